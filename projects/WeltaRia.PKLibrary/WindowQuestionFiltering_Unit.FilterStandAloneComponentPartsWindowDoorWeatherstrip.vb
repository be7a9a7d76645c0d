' Filters the component-parts questions of a window for stand-alone window or door weatherstrip
' orders, showing only answers the parts catalog holds for the choices already made, then filling
' in and locking the resulting part data. The questions are handled as a chain: hide a question's
' answers, run one catalog query through FillAttributeDataset, show the answers whose values
' appear in the rows, call ValidateCurrentQuestion, then read the settled choice with
' GetQuestionCurrentBackEndValue to key the next query. Series, product, location, profile, color,
' material and ADA are settled in that order, and the full key then selects a part number whose
' unit, description and lead time come from PKOtherPartData. The question objects are passed by
' reference and changed in place, while one strSQL, strFilter and objDataset are reused by every
' step.
Option Strict Off
Option Explicit On

Imports WeltaRia.Data
Imports TormeVex

Partial Public Class WindowQuestionFiltering_Unit
    Inherits WeltaRia.VSAPKLibrary

    ''' <summary>
    ''' Filters the component-parts questions for a stand-alone window or door weatherstrip order.
    ''' Each question is narrowed to the answers the catalog supports for the choices above it. The
    ''' chosen part's number, unit, description and lead time are then filled in and locked. Order
    ''' matters, because each query is built from backend values read after the previous question
    ''' was validated.
    ''' </summary>
    Private Sub FilterStandAloneComponentPartsWindowDoorWeatherstrip(ByVal SourceWindow As AWindow, ByRef Series As Question, ByRef SubCategory As Question, _
                                                          ByRef SubAssembly As Question, ByRef Color As Question, ByRef ComponentProfile As Question, ByRef ComponentProfileObsoleteHelper As Question, _
                                                          ByRef Material As Question, ByRef ADA As Question, ByRef Quantity As Question, ByRef Size As Question, ByRef SpecifyPartLength As Question, _
                                                          ByRef PartNumber As Question, ByRef BasePartNumber As Question, ByRef ProfileNumber As Question, ByRef PartMasterUOM As Question, ByRef PartDescription As Question, ByRef PartLeadtime As Question)

        ' Every question is required. If any is missing, the method returns before changing
        ' visibility on any of them.
        If Series Is Nothing Then Exit Sub
        If SubCategory Is Nothing Then Exit Sub
        If SubAssembly Is Nothing Then Exit Sub
        If Color Is Nothing Then Exit Sub
        If Material Is Nothing Then Exit Sub
        If ADA Is Nothing Then Exit Sub
        If Quantity Is Nothing Then Exit Sub
        If Size Is Nothing Then Exit Sub
        If SpecifyPartLength Is Nothing Then Exit Sub
        If PartNumber Is Nothing Then Exit Sub
        If BasePartNumber Is Nothing Then Exit Sub
        If ProfileNumber Is Nothing Then Exit Sub
        If ComponentProfile Is Nothing Then Exit Sub
        If ComponentProfileObsoleteHelper Is Nothing Then Exit Sub
        If PartMasterUOM Is Nothing Then Exit Sub
        If PartDescription Is Nothing Then Exit Sub
        If PartLeadtime Is Nothing Then Exit Sub

        Dim WindowWeatherstrip As Boolean
        Dim DoorWeatherstrip As Boolean

        Dim SwingDoor As Boolean
        Dim SlidingDoor As Boolean
        Dim FoldingDoor As Boolean
        Dim FoldingWindow As Boolean
        Dim ExteriorSingleDoor As Boolean
        Dim ExteriorSwingingDoor As Boolean
        Dim Casement As Boolean
        Dim Awning As Boolean
        Dim Basement As Boolean
        Dim DoubleHung As Boolean
        Dim SingleHung As Boolean
        Dim DoubleSlider As Boolean
        Dim SingleSlider As Boolean
        Dim TripleSlider As Boolean
        Dim PictureSlider As Boolean
        Dim SpringConversionKit As Boolean
        Dim MultiSlide As Boolean
        Dim HasProfiles As Boolean
        Dim HasMaterial As Boolean
        Dim HasADA As Boolean
        Dim ProfileFound As Boolean
        Dim ProfileNumberFound As Boolean
        Dim PartNumberFound As Boolean
        Dim isUltra As Boolean
        Dim isHeritage As Boolean
        Dim isClassic As Boolean

        WindowWeatherstrip = CSSharedFunctions.CC_IsStandAloneComponentPartsWindowWeatherstrip(SourceWindow)
        DoorWeatherstrip = CSSharedFunctions.CC_IsStandAloneComponentPartsDoorWeatherstrip(SourceWindow)
        ' Read once here and consulted only by the Quantity step of the Attributes-table path,
        ' where it decides whether Quantity is shown at all.
        Dim IsOnDevServer As Boolean = CSSharedFunctions.CC_IsUserOnDevServer(SourceWindow)

        ' Only stand-alone weatherstrip orders are filtered here; other component types leave
        ' every question untouched.
        If WindowWeatherstrip = False And DoorWeatherstrip = False Then Exit Sub

        Dim ShowAnswers As Boolean
        ' Each Has flag records whether at least one answer of its question matched a catalog row.
        ' The question is made visible only when its flag is set, so a question whose answers all
        ' fail stays hidden while its answers are also hidden.
        Dim HasSeries As Boolean
        Dim HasSubCat As Boolean
        Dim HasSubAssy As Boolean
        Dim HasColor As Boolean

        Dim HideAlllAnswers As Boolean
        ' strSQL and strFilter are rebuilt from scratch by each step, so nothing from one query
        ' leaks into the next. Most values quoted into them go through EscapeForSQL first, which
        ' keeps an answer text containing a quote from breaking the statement.
        Dim strSQL As String
        Dim strFilter As String
        Dim ContentType As String = ""

        ' If both checks report true, window weatherstrip wins. ContentType is the first key of
        ' every catalog query below.
        If WindowWeatherstrip = True Then
            ContentType = "Window Weatherstrip"
        ElseIf DoorWeatherstrip = True Then
            ContentType = "Door Weatherstrip"
        End If

        HasProfiles = False
        ' True for component-parts service orders. In the catalog path, this and the from-unit
        ' check make the series and product come from the unit instead of from the Series and
        ' Component Product answers.
        Dim isSingleBoard As Boolean = CSSharedFunctions.CC_IsComponentPartsService(SourceWindow)

        ' Most steps set objDataset to Nothing and then pass it to FillAttributeDataset, which
        ' fills it with the rows of strSQL. The rows are then either read directly or tested with
        ' ComponentPart_CheckIfAnswerValid, so one table object serves every step in turn.
        Dim objDataset As DataTable = Nothing
        Dim strBE As String, strSeriesBE As String, strSubCatBE As String, strSubAssyBE As String
        strBE = "" : strSeriesBE = "" : strSubCatBE = ""

        ShowAnswers = False
        HasSeries = False
        HasSubCat = False
        HasSubAssy = False
        HasColor = False
        HasMaterial = False
        HasADA = False

        DoubleHung = False
        SingleHung = False
        DoubleSlider = False
        SingleSlider = False
        TripleSlider = False
        PictureSlider = False
        Casement = False
        Awning = False
        Basement = False
        SwingDoor = False
        SlidingDoor = False
        ExteriorSwingingDoor = False
        ExteriorSingleDoor = False
        FoldingDoor = False
        FoldingWindow = False
        SpringConversionKit = False
        MultiSlide = False

        Dim strAnswerValue As String
        ' Selects between the two filtering paths below: "Old" keys everything on GroupID rows of
        ' the Attributes table, "New" queries the weatherstrip catalog tables directly. The value
        ' set here picks the catalog path.
        Dim strStatus As String = "New"

        Dim intVal1 As Integer
        Dim intVal2 As Integer

        Dim Forgent As Boolean
        Forgent = False
        Dim ShowAll As Boolean
        ShowAll = False
        isUltra = False
        isClassic = False
        isHeritage = False
        Dim IsSingleHung As Boolean
        Dim IsDoubleHung As Boolean
        Dim isVivante As Boolean
        Dim isTeutonic As Boolean

        ' Forgent series access comes from a FORGENT client grouping or from the security XML
        ' containing the access key. Either one is enough.
        If Not clientInfo Is Nothing Then
            If Not clientInfo.Groupings Is Nothing Then
                ' Each grouping loop walks every grouping without stopping early. One matching
                ' grouping is enough, and no later grouping can clear a flag once it is set.
                For Each objGroup As ClientGrouping In clientInfo.Groupings
                    If objGroup.IntegrationID = "FORGENT" Then
                        Forgent = True
                    End If
                Next
            End If
        End If
        If LibraryObject IsNot Nothing AndAlso LibraryObject.UserObject IsNot Nothing Then
            If LibraryObject.UserObject.SecurityXML IsNot Nothing Then
                ' Contains is a plain, case-sensitive substring test over the whole security XML
                ' text, not an XML parse, so the key counts wherever it appears in that text.
                If LibraryObject.UserObject.SecurityXML.Contains("Milenix_CanAccessForgentByUser") Then
                    Forgent = True
                End If
            End If
        End If

        IsSingleHung = False

        ' Set by the VLONLY or VISTA grouping. It only gates the VistaLuxe series.
        If Not clientInfo Is Nothing Then
            If Not clientInfo.Groupings Is Nothing Then
                For Each objGroup As ClientGrouping In clientInfo.Groupings
                    If objGroup.IntegrationID = "VLONLY" Or objGroup.IntegrationID = "VISTA" Then
                        IsSingleHung = True
                        '*** CGO-13436
                    End If
                Next
            End If
        End If

        ' Set by the VIVANTE grouping. It only gates the Vivante series.
        IsDoubleHung = False
        If Not clientInfo Is Nothing Then
            If Not clientInfo.Groupings Is Nothing Then
                For Each objGroup As ClientGrouping In clientInfo.Groupings
                    If objGroup.IntegrationID = "VIVANTE" Then
                        IsDoubleHung = True
                    End If
                Next
            End If
        End If

        ' Set by the TTONLY or 4500 grouping. It gates the Teutonic series.
        isTeutonic = False
        If Not clientInfo Is Nothing Then
            If Not clientInfo.Groupings Is Nothing Then
                For Each objGroup As ClientGrouping In clientInfo.Groupings
                    If objGroup.IntegrationID = "TTONLY" Or objGroup.IntegrationID = "4500" Then
                        isTeutonic = True
                    End If
                Next
            End If
        End If

        ' These strings hold the settled backend value of each question as the chain advances.
        ' Inside the answer loops the same variables are also reused to hold each candidate
        ' answer's backend name, so their value depends on where in the method they are read.
        Dim strSeries As String
        Dim strSubCat As String
        Dim strSubAssy As String
        Dim strLocation As String
        Dim strColor As String
        Dim strMaterial As String
        Dim strADA As String
        Dim strProfile As String
        Dim strProfileNumber As String
        Dim strMaterialValue As String

        strSeries = ""
        strSubCat = ""
        strSubAssy = ""
        strLocation = ""
        strColor = ""
        strMaterial = ""
        strADA = ""
        strProfile = ""

        ProfileNumberFound = False
        PartNumberFound = False

        ' In the Attributes-table path, GroupID 357 rows hold a "::"-joined key in Attr1: content
        ' type, series, product, location, color. Attr2 starts with material and ADA, and
        ' AttrValue starts with part number and profile number.
        If strStatus = "Old" Then
            If Not Series Is Nothing Then Series.HideAllAnswers()
            For Each objAnswer As Answer In Series.Answers
                strSeries = objAnswer.BackendName
                ' A series the client may not see is turned into "N/A" and skipped, which leaves
                ' its answer hidden; the same four gates are applied in the catalog path.
                If strSeries.Contains("Forgent") And Forgent = False Then strSeries = "N/A"
                If strSeries.Contains("Teutonic") And isTeutonic = False Then strSeries = "N/A"
                If strSeries.Contains("VistaLuxe") And IsSingleHung = False Then strSeries = "N/A"
                If strSeries.Contains("Vivante") And IsDoubleHung = False Then strSeries = "N/A"
                If strSeries <> "N/A" Then
                    strSQL = "SELECT AttrValue FROM Attributes WHERE "
                    ' The key prefix "Window Weatherstrip::Ultra Series::%" matches every row for
                    ' that series.
                    strSQL = strSQL & "Attr1 like  '" & CSSharedFunctions.EscapeForSQL(ContentType) & "::" & CSSharedFunctions.EscapeForSQL(strSeries) & "::%'"
                    strSQL = strSQL & " AND GroupID = 357"
                    objDataset = Nothing

                    ' In this path every answer costs one query of its own. The answer is shown if
                    ' any returned AttrValue is non-empty, so a single row is enough to keep it.
                    FillAttributeDataset(strSQL, objDataset)
                    For Each objDataRow As DataRow In objDataset.Rows
                        strAnswerValue = objDataRow.Item("AttrValue").ToString
                        If strAnswerValue <> "" Then
                            HasSeries = True
                            objAnswer.Visible = True
                        End If
                    Next
                End If
            Next
            If HasSeries = True Then Series.Visible = True
            ValidateCurrentQuestion(Series, Nothing)

            strSeriesBE = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Component Parts", "Component Series", True, "")

            ' Exact comparisons, so at most one of these three flags is set, and a series whose
            ' backend name differs in spelling sets none.
            If strSeriesBE = "Ultra Series" Then
                isUltra = True
            ElseIf strSeriesBE = "Heritage Series" Then
                isHeritage = True
            ElseIf strSeriesBE = "Classic Series" Then
                isClassic = True
            End If

            If Not SubCategory Is Nothing Then
                Call SubCategory.HideAllAnswers()
            End If

            For Each objAnswer As Answer In SubCategory.Answers
                strSubCat = objAnswer.BackendName
                strSQL = "SELECT AttrValue FROM Attributes WHERE "
                ' The pattern ends in "::%", so the product must be a whole field. With series
                ' "Ultra Series" and product "Casement" it becomes "Window Weatherstrip::Ultra
                ' Series::Casement::%", which does not match a product field such as "Casement
                ' Left".
                strSQL = strSQL & "Attr1 like  '" & CSSharedFunctions.EscapeForSQL(ContentType) & "::" & CSSharedFunctions.EscapeForSQL(strSeriesBE) & "::" & CSSharedFunctions.EscapeForSQL(strSubCat) & "::%'"
                strSQL = strSQL & " AND GroupID = 357"
                objDataset = Nothing
                FillAttributeDataset(strSQL, objDataset)
                For Each objDataRow As DataRow In objDataset.Rows
                    strAnswerValue = objDataRow.Item("AttrValue").ToString
                    If strAnswerValue <> "" Then
                        HasSubCat = True
                        objAnswer.Visible = True
                    End If
                Next

            Next
            If HasSubCat = True Then SubCategory.Visible = True
            If Not SubCategory Is Nothing Then
                ' Window weatherstrip never offers these two door products here, even when rows
                ' exist for them in the catalog.
                If WindowWeatherstrip = True Then
                    SubCategory.Answers.SetVisible(False, "Exterior Swinging Door")
                    SubCategory.Answers.SetVisible(False, "Sliding Door")
                End If
            End If
            ValidateCurrentQuestion(SubCategory, Nothing)

            strSubCatBE = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Component Parts", "Component Product", True, "")
            If strSubCatBE = "Double Hung" Then DoubleHung = True
            If strSubCatBE = "Single Hung" Then SingleHung = True
            If strSubCatBE = "Double Slider" Then DoubleSlider = True
            If strSubCatBE = "Single Slider" Then SingleSlider = True
            If strSubCatBE = "Triple Slider" Then TripleSlider = True
            If strSubCatBE = "Picture Slider" Then PictureSlider = True
            If strSubCatBE = "Casement" Then Casement = True
            If strSubCatBE = "Awning" Then Awning = True
            If strSubCatBE = "Basement" Then Basement = True
            If strSubCatBE = "Sliding Door" Then SlidingDoor = True
            If strSubCatBE = "Multi Slide" Then MultiSlide = True
            If strSubCatBE = "Exterior Swinging Door" Then ExteriorSwingingDoor = True
            If strSubCatBE = "Folding Door" Then FoldingDoor = True
            If strSubCatBE = "Folding Window" Then FoldingWindow = True
            If strSubCatBE = "Folding Window" Or strSubCatBE = "Folding Door" Then SwingDoor = True
            If strSubCatBE = "Spring Conversion Kit" Then SpringConversionKit = True

            If Not SubAssembly Is Nothing Then
                SubAssembly.Answers.HideAllAnswers()
                For Each objAnswer As Answer In SubAssembly.Answers
                    strSubAssy = objAnswer.BackendName
                    strSQL = "SELECT AttrValue FROM Attributes WHERE "
                    ' This pattern has no "::" before the %, so the location matches as a prefix
                    ' of its field. A location of "Sill" also matches a row whose location field
                    ' begins with "Sill" and continues with more text.
                    strSQL = strSQL & "Attr1 like  '" & CSSharedFunctions.EscapeForSQL(ContentType) & "::" & CSSharedFunctions.EscapeForSQL(strSeriesBE) & "::" & CSSharedFunctions.EscapeForSQL(strSubCatBE) & "::" & CSSharedFunctions.EscapeForSQL(strSubAssy) & "%'"
                    strSQL = strSQL & " AND GroupID = 357"
                    objDataset = Nothing
                    FillAttributeDataset(strSQL, objDataset)
                    For Each objDataRow As DataRow In objDataset.Rows
                        strAnswerValue = objDataRow.Item("AttrValue").ToString
                        If strAnswerValue <> "" Then
                            HasSubAssy = True
                            objAnswer.Visible = True
                        End If
                    Next
                Next
                If HasSubAssy = True Then SubAssembly.Visible = True
                ValidateCurrentQuestion(SubAssembly, Nothing)
            End If

            ' strLocation is the settled attachment location. Together with series and product it
            ' keys the profile, color, material, ADA and part-number steps that follow.
            strLocation = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Component Parts", "This Part is Attached To or Associated With", True, "")

            If Not ComponentProfile Is Nothing Then ComponentProfile.HideAllAnswers()
            strProfileNumber = ""

            For Each objAnswer As Answer In ComponentProfile.Answers
                strProfile = objAnswer.BackendName
                strSQL = "SELECT AttrValue FROM Attributes WHERE "
                ' The key ends at the location, so the same rows come back for every profile
                ' answer; only the second "::" field of each AttrValue decides which answer is
                ' shown.
                strSQL = strSQL & "Attr1 like '" & CSSharedFunctions.EscapeForSQL(ContentType) & "::" & CSSharedFunctions.EscapeForSQL(strSeriesBE) & "::" & CSSharedFunctions.EscapeForSQL(strSubCatBE) & "::" & CSSharedFunctions.EscapeForSQL(strLocation) & "::%'"

                strSQL = strSQL & " AND GroupID = 357"
                objDataset = Nothing
                FillAttributeDataset(strSQL, objDataset)
                For Each objDataRow As DataRow In objDataset.Rows
                    strAnswerValue = objDataRow.Item("AttrValue").ToString
                    If strAnswerValue <> "" Then
                        HasProfiles = True
                        Dim arrAns() As String = Split(strAnswerValue, "::")
                        ' Needs at least three "::" fields. The second field is compared with the
                        ' answer's backend name.
                        If UBound(arrAns) > 1 Then
                            ' For an AttrValue of "P1::BFMGP::x", Split gives three fields,
                            ' arrAns(1) is "BFMGP", and only the answer whose backend name is
                            ' "BFMGP" is made visible by that row.
                            strProfileNumber = arrAns(1)
                            If objAnswer.BackendName = strProfileNumber Then
                                objAnswer.Visible = True
                            End If
                        End If
                    End If
                Next

                ' The substitution rules below test the answer's DisplayName and do not depend on
                ' whether the answer just matched a row, so any answer carrying one of these codes
                ' as its DisplayName triggers them.
                If strSubCatBE = "Sliding Door" Then
                    If objAnswer.DisplayName = "BFMGP" Then
                        ComponentProfile.Answers("BFMGP").Visible = False
                        If strLocation = "Sill" Then
                            ComponentProfile.Answers.SetVisible(True, "4-WIDE ASTRAGAL SILL END PLUG")
                            ComponentProfile.Answers.SetVisible(True, "PARTING STOP FOAM PLUG")
                        ElseIf strLocation = "Frame" Then
                            ComponentProfile.Answers.SetVisible(True, "PARTING STOP FOAM PLUG")
                        ElseIf strLocation = "Astragal" Then
                            ComponentProfile.Answers.SetVisible(True, "4-WIDE ASTRAGAL SILL END PLUG")
                        End If
                    ElseIf objAnswer.DisplayName = "BHDGP" Then
                        ComponentProfile.Answers.SetVisible(False, "BHDGP")
                        If strLocation = "Frame" Then
                            ComponentProfile.Answers.SetVisible(True, "DUST BLOCK ASSEMBLY")
                            ComponentProfile.Answers.SetVisible(True, "DUST BLOCK PAD")
                        ElseIf strLocation = "Sill" Then
                            ComponentProfile.Answers.SetVisible(True, "DUST BLOCK ASSEMBLY")
                        End If
                    ElseIf objAnswer.DisplayName = "BFMSL" Then
                        ComponentProfile.Answers.SetVisible(False, "BFMSL")
                        If strLocation = "Sill" Then ComponentProfile.Answers.SetVisible(True, "CENTER SILL PLUG")
                    End If
                ElseIf strSubCatBE = "Exterior Swinging Door" Then
                    ' The exterior swinging door rules are chosen first by location and then by
                    ' code. A code not listed for the chosen location keeps whatever visibility
                    ' its match gave it.
                    If strLocation = "Sill" Then
                        If objAnswer.DisplayName = "BFMSL" Then
                            ComponentProfile.Answers.SetVisible(False, "BFMSL")
                            If strLocation = "Sill" Then ComponentProfile.Answers.SetVisible(True, "CENTER SILL PLUG")
                        ElseIf objAnswer.DisplayName = "BFMTD" Then
                            ComponentProfile.Answers("BFMTD").Visible = False
                            If strLocation = "Sill" Then ComponentProfile.Answers.SetVisible(True, "ASTRAGAL GASKET")
                        End If
                    ElseIf strLocation = "Astragal" Then
                        If objAnswer.DisplayName = "BFMMD" Then
                            ComponentProfile.Answers.SetVisible(False, "BFMMD")
                            ComponentProfile.Answers.SetVisible(True, "ASTRAGAL FOAM PAD")
                        ElseIf objAnswer.DisplayName = "BFMTD" Then
                            ComponentProfile.Answers.SetVisible(False, "BFMTD")
                            ComponentProfile.Answers.SetVisible(True, "ACTIVE ASTRAGAL PAD")
                        ElseIf objAnswer.DisplayName = "BHDDR" Then
                            ComponentProfile.Answers.SetVisible(False, "BHDDR")
                            ComponentProfile.Answers.SetVisible(False, "ADJUSTABLE SILL DUST PAD")
                        ElseIf objAnswer.DisplayName = "BHDTD" Then
                            ComponentProfile.Answers.SetVisible(False, "BHDTD")
                            ComponentProfile.Answers.SetVisible(True, "ASTRAGAL SILL BLOCK")
                        ElseIf objAnswer.DisplayName = "BFMGP" Then
                            ComponentProfile.Answers.SetVisible(False, "BFMGP")
                            ComponentProfile.Answers.SetVisible(True, "4-WIDE ASTRAGAL SILL END PLUG")
                        End If
                    ElseIf strLocation = "Frame" Then
                        If objAnswer.DisplayName = "BFMDR" Then
                            ComponentProfile.Answers.SetVisible(False, "BFMDR")
                            ComponentProfile.Answers.SetVisible(True, "CORNER PAD PILE H/SILL")
                        ElseIf objAnswer.DisplayName = "BFMMD" Then
                            ComponentProfile.Answers.SetVisible(False, "BFMMD")
                            ComponentProfile.Answers.SetVisible(True, "WSTP PILE CLEAR FIN")
                        ElseIf objAnswer.DisplayName = "BWSAC" Then
                        End If
                    ElseIf strLocation = "Panel" Then
                        If objAnswer.DisplayName = "BFMDR" Then
                            ComponentProfile.Answers.SetVisible(False, "BFMDR")
                            ComponentProfile.Answers.SetVisible(True, "CORNER PAD PILE H/SILL")
                        ElseIf objAnswer.DisplayName = "BFMXM" Then
                            ComponentProfile.Answers.SetVisible(False, "BFMXM")
                            ComponentProfile.Answers.SetVisible(True, "ASTRAGAL END PAD")
                        ElseIf objAnswer.DisplayName = "BWSAC" Then
                            ComponentProfile.Answers.SetVisible(False, "BWSAC")
                            ComponentProfile.Answers.SetVisible(True, "K-DOOR SWEEP")
                        ElseIf objAnswer.DisplayName = "BFMGP" Then
                            ComponentProfile.Answers.SetVisible(False, "BFMGP")
                            ComponentProfile.Answers.SetVisible(True, "PARTING STOP FOAM PLUG")
                        End If
                    End If
                ElseIf strSubCatBE.Contains("Double Hung") Or strSubCatBE.Contains("Single Hung") Then
                    ' Contains is used, so any product whose name includes Double Hung or Single
                    ' Hung gets the BFMDH rules, not only those two exact names.
                    If objAnswer.DisplayName = "BFMDH" Then
                        ComponentProfile.Answers("BFMDH").Visible = False
                        If strLocation = "Frame" Then

                            'Begin - CGO-34806

                            ComponentProfile.Answers.SetVisible(True, "JAMBLINER BOTTOM END CAP (L/R)")
                            ComponentProfile.Answers.SetVisible(True, "FOAM DUST PLUG")
                            ComponentProfile.Answers.SetVisible(True, "FOAM JAMBLINER ENDCAP")
                            ComponentProfile.Answers.SetVisible(True, "PAD PILE")
                            ComponentProfile.Answers.SetVisible(True, "JAMBLINER END PAD")
                            ComponentProfile.Answers.SetVisible(True, "FOAM PLUG (DH / CS)")
                            ComponentProfile.Answers.SetVisible(True, "END PAD (SH / SLIDER)")

                            'End  - CGO-34806

                        ElseIf strLocation = "Jambliner" Then
                            ComponentProfile.Answers.SetVisible(True, "CENTER JAMBLINER PLUG")
                            ComponentProfile.Answers.SetVisible(True, "CHECKRAIL END PAD (LEFT)") 'CGO-34806
                            ComponentProfile.Answers.SetVisible(True, "CHECKRAIL END PAD (RIGHT)") 'CGO-34806
                        End If
                    End If
                End If
            Next

            If HasProfiles = True Then
                ComponentProfile.Visible = True
            End If
            If Not ComponentProfileObsoleteHelper Is Nothing Then
                If Not ComponentProfile.CurrentAnswer Is Nothing Then
                    If ComponentProfile.CurrentAnswer.Visible = False Then
                        Select Case ComponentProfile.CurrentAnswerBackendName
                            Case "B5013", "B5041"
                                ComponentProfileObsoleteHelper.CurrentStringValue = ComponentProfile.CurrentAnswerBackendName
                        End Select
                    End If
                End If
            End If
            ValidateCurrentQuestion(ComponentProfile, Nothing)
            strProfile = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Component Parts", "Component Profile", True, "")

            HasColor = False
            Dim HasColorValue As Boolean
            HasColorValue = False
            If Not Color Is Nothing Then
                Color.Answers.HideAllAnswers()
                For Each objAnswer As Answer In Color.Answers
                    strColor = objAnswer.BackendName

                    If ContentType <> "" Then
                        HasColorValue = True
                        strSQL = "SELECT AttrValue FROM Attributes WHERE "
                        ' Attr1 is compared with = here, so the whole five-field key must match.
                        ' The profile is searched inside AttrValue with a leading %, so
                        ' "%BFMGP::%" matches it in any position as long as "::" follows it.
                        strSQL = strSQL & "Attr1 = '" & CSSharedFunctions.EscapeForSQL(ContentType) & "::" & CSSharedFunctions.EscapeForSQL(strSeriesBE) & "::" & CSSharedFunctions.EscapeForSQL(strSubCatBE) & "::" & CSSharedFunctions.EscapeForSQL(strLocation) & "::" & CSSharedFunctions.EscapeForSQL(strColor) & "'"
                        strSQL = strSQL & "AND AttrValue like  '%" & CSSharedFunctions.EscapeForSQL(strProfile) & "::%'"
                        strSQL = strSQL & " AND GroupID = 357"
                        objDataset = Nothing
                        FillAttributeDataset(strSQL, objDataset)
                        For Each objDataRow As DataRow In objDataset.Rows
                            strAnswerValue = objDataRow.Item("AttrValue").ToString
                            ' A value of "0" counts as no match from this step on, while the
                            ' series, product, location and profile steps accept any non-empty
                            ' value.
                            If strAnswerValue <> "" And strAnswerValue <> "0" Then
                                HasColor = True
                                objAnswer.Visible = True
                            End If
                        Next
                    End If
                Next
                If HasColor And HasColorValue Then Color.Visible = True
                ValidateCurrentQuestion(Color, Nothing)

            End If

            strColor = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Component Parts", "Color", True, "")
            strMaterialValue = ""

            If Not Material Is Nothing Then
                Material.Answers.HideAllAnswers()
                objDataset = Nothing
                For Each objAnswer As Answer In Material.Answers
                    strMaterial = objAnswer.BackendName
                    If ContentType = "Window Weatherstrip" Or ContentType = "Door Weatherstrip" Then
                        strSQL = "SELECT AttrValue FROM Attributes WHERE "
                        strSQL = strSQL & "Attr1 = '" & CSSharedFunctions.EscapeForSQL(ContentType) & "::" & CSSharedFunctions.EscapeForSQL(strSeriesBE) & "::" & CSSharedFunctions.EscapeForSQL(strSubCatBE) & "::" & CSSharedFunctions.EscapeForSQL(strLocation) & "::" & CSSharedFunctions.EscapeForSQL(strColor) & "'"
                        ' Attr2 must start with the material followed by "::", which follows the
                        ' Attr2 layout of material first and ADA second.
                        strSQL = strSQL & "AND Attr2 like  '" & CSSharedFunctions.EscapeForSQL(strMaterial) & "::%'"
                        strSQL = strSQL & "AND AttrValue like  '%" & CSSharedFunctions.EscapeForSQL(strProfile) & "::%'"
                        strSQL = strSQL & " AND GroupID = 357"
                        FillAttributeDataset(strSQL, objDataset)
                        For Each objDataRow As DataRow In objDataset.Rows
                            strAnswerValue = objDataRow.Item("AttrValue").ToString
                            If strAnswerValue <> "" And strAnswerValue <> "0" Then
                                HasMaterial = True
                                objAnswer.Visible = True
                            End If
                            Dim arrAnsValue() As String = Split(strAnswerValue, "::")
                            If UBound(arrAnsValue) > 1 Then
                                strProfileNumber = arrAnsValue(1)
                                If strMaterialValue = objAnswer.BackendName Then
                                    objAnswer.Visible = True
                                End If
                            End If
                            Material.CurrentStringValue = strMaterialValue
                        Next
                    End If
                Next
                If HasMaterial = True Then Material.Visible = True
                ValidateCurrentQuestion(Material, Nothing)
            End If

            strMaterial = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Component Parts", "Material", True, "")

            If Not ADA Is Nothing Then
                ADA.Answers.HideAllAnswers()
                For Each objAnswer As Answer In ADA.Answers
                    strADA = objAnswer.BackendName
                    strSQL = "SELECT AttrValue FROM Attributes WHERE "
                    strSQL = strSQL & "Attr1 = '" & CSSharedFunctions.EscapeForSQL(ContentType) & "::" & CSSharedFunctions.EscapeForSQL(strSeriesBE) & "::" & CSSharedFunctions.EscapeForSQL(strSubCatBE) & "::" & CSSharedFunctions.EscapeForSQL(strLocation) & "::" & CSSharedFunctions.EscapeForSQL(strColor) & "'"
                    ' The leading % lets the material sit anywhere in Attr2, and with no "::"
                    ' after the ADA value it matches as a prefix, so "Yes" would also match a
                    ' field starting with "Yes".
                    strSQL = strSQL & "AND Attr2 like  '%" & CSSharedFunctions.EscapeForSQL(strMaterial) & "::" & CSSharedFunctions.EscapeForSQL(strADA) & "%'"
                    strSQL = strSQL & " AND GroupID = 357"
                    objDataset = Nothing
                    FillAttributeDataset(strSQL, objDataset)
                    For Each objDataRow As DataRow In objDataset.Rows
                        strAnswerValue = objDataRow.Item("AttrValue").ToString
                        If strAnswerValue <> "" And strAnswerValue <> "0" Then
                            HasADA = True
                            objAnswer.Visible = True
                        End If
                    Next
                Next
                If HasADA = True Then ADA.Visible = True
                ValidateCurrentQuestion(ADA, Nothing)
            End If

            ' Quantity is shown in this path only on a dev server.
            If IsOnDevServer AndAlso Quantity IsNot Nothing Then Quantity.Visible = True
            ' Validation runs whether or not Quantity was shown, so its current answer is settled
            ' on every pass through this path.
            ValidateCurrentQuestion(Quantity, Nothing)

            Dim strADABE As String

            'Begin - CGO-11143
            If Not Size Is Nothing _
                AndAlso (Not Size.Answers("Specify in Inches") Is Nothing _
                And Not Size.Answers("Lineal Feet") Is Nothing) Then

                ' Both named answers must exist before Size is touched. Then every other size
                ' answer is hidden, the question is shown, and only these two are offered.
                Size.Answers.HideAllAnswers()
                Size.Visible = True

                Size.Answers.SetVisible(True, "Specify in Inches")
                Size.Answers.SetVisible(True, "Lineal Feet")
            End If
            ValidateCurrentQuestion(Size, Nothing)

            Dim strSize As String
            strSize = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Component Parts", "Size", True, "")

            'End - CGO-11143

            If Not SpecifyPartLength Is Nothing And strSize = "Specify in Inches" Or strSize = "Lineal Feet" Then
                ' VB evaluates And before Or, so this shows the length entry when Size is "Specify
                ' in Inches" with SpecifyPartLength present, or whenever Size is "Lineal Feet".
                SpecifyPartLength.Visible = True
            End If
            ValidateCurrentQuestion(SpecifyPartLength, Nothing)

            ' strADABE is the ADA answer left after validation and becomes the second value
            ' matched inside Attr2 by the part-number query.
            strADABE = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Component Parts", "ADA Universal Design Approved", True, "")

            Dim strPartNumber As String
            strPartNumber = ""

            If Not PartNumber Is Nothing And Not BasePartNumber Is Nothing Then
                PartNumber.Answers.HideAllAnswers()
                BasePartNumber.Answers.HideAllAnswers()

                ProfileFound = False
                PartNumberFound = False
                strSQL = "SELECT AttrValue FROM Attributes WHERE "
                ' One query for the fully specified key. Every row that passes the check below
                ' overwrites the part and profile numbers, so when several rows qualify the last
                ' one returned decides.
                strSQL = strSQL & "Attr1 = '" & CSSharedFunctions.EscapeForSQL(ContentType) & "::" & CSSharedFunctions.EscapeForSQL(strSeriesBE) & "::" & CSSharedFunctions.EscapeForSQL(strSubCatBE) & "::" & CSSharedFunctions.EscapeForSQL(strLocation) & "::" & CSSharedFunctions.EscapeForSQL(strColor) & "'"
                strSQL = strSQL & "AND Attr2 like  '%" & CSSharedFunctions.EscapeForSQL(strMaterial) & "::" & CSSharedFunctions.EscapeForSQL(strADABE) & "%'"
                strSQL = strSQL & " AND GroupID = 357"
                objDataset = Nothing

                FillAttributeDataset(strSQL, objDataset)
                For Each objDataRow As DataRow In objDataset.Rows
                    strAnswerValue = objDataRow.Item("AttrValue").ToString
                    ' Empty, "0" and "N/A" values count as no match.
                    If strAnswerValue <> "" And strAnswerValue <> "0" And strAnswerValue <> "N/A" Then
                        ProfileFound = True
                        PartNumberFound = True
                        Dim arrAns() As String = Split(strAnswerValue, "::")
                        ' UBound > 0 needs at least two fields. A value without "::" leaves
                        ' strPartNumber as an earlier row set it, or empty, and the contact-text
                        ' rule below then covers the empty case.
                        If UBound(arrAns) > 0 Then
                            strPartNumber = arrAns(0)
                        End If
                        If UBound(arrAns) > 1 Then
                            strProfileNumber = arrAns(1)
                        End If
                        ' A row with an empty first field still counts as found, and the contact
                        ' text becomes its part number.
                        If strPartNumber = "" Then
                            strPartNumber = "Part Not in Sharepoint - Contact Customer Service"
                            ProfileFound = True
                        End If
                    End If
                Next

                ' For sliding doors these accessory profiles get fixed part numbers, overriding
                ' anything the query returned.
                If SlidingDoor = True Then
                    If strProfile = "4-WIDE ASTRAGAL SILL END PLUG" Then
                        strPartNumber = "5132900"
                        ProfileFound = True
                        PartNumberFound = True
                    ElseIf strProfile = "PARTING STOP FOAM PLUG" Then
                        strPartNumber = "5132010"
                        ProfileFound = True
                        PartNumberFound = True
                    ElseIf strProfile = "DUST BLOCK ASSEMBLY" Then
                        strPartNumber = "5142630"
                        ProfileFound = True
                        PartNumberFound = True
                    ElseIf strProfile = "CENTER SILL PLUG" Then
                        strPartNumber = "5056420"
                        ProfileFound = True
                        PartNumberFound = True
                    End If
                End If

                ' On the found path the part fields are filled here. PartNumber is written again
                ' after this block, so the contact text can still replace a result when nothing
                ' was found.
                If ProfileFound = True Then
                    PartNumber.Visible = True
                    If Not BasePartNumber Is Nothing Then BasePartNumber.CurrentStringValue = strPartNumber
                    If Not PartNumber Is Nothing Then
                        PartNumber.CurrentStringValue = strPartNumber
                        PartNumber.Locked = True
                        PartNumber.CommonLocked = WeltaRia.CommonLock.Unlocked

                        ' PKOtherPartData is looked up by whatever strPartNumber holds at this
                        ' point, including the contact text set above for a row with an empty
                        ' first field.
                        Dim arrOtherData As String() = Split(CSSharedFunctions.PKOtherPartData(SourceWindow, strPartNumber), "|")

                        ' Same field layout as the part data in the New path: 0 is the
                        ' description, 1 the unit, 3 the lead time.
                        If UBound(arrOtherData) > 0 Then
                            Dim strpartMasterUOM As String = Trim(arrOtherData(1))
                            If strpartMasterUOM <> "UNKNOWN" And strpartMasterUOM <> "" Then
                                PartMasterUOM.Visible = True
                                PartMasterUOM.CurrentStringValue = strpartMasterUOM
                                PartMasterUOM.Locked = True
                                PartMasterUOM.CommonLocked = WeltaRia.CommonLock.Unlocked
                            End If
                        End If

                        If UBound(arrOtherData) > 0 Then
                            Dim strPartDescription As String = Trim(arrOtherData(0))
                            If strPartDescription <> "UNKNOWN" And strPartDescription <> "" Then
                                PartDescription.Visible = True
                                PartDescription.CurrentStringValue = strPartDescription
                                PartDescription.Locked = True
                                PartDescription.CommonLocked = WeltaRia.CommonLock.Unlocked
                                If Not strProfile Is Nothing Then HasProfiles = True
                            End If
                        End If

                        If UBound(arrOtherData) > 3 Then
                            Dim strPartLeadtime As String = Trim(arrOtherData(3))
                            If strPartLeadtime <> "UNKNOWN" And strPartLeadtime <> "0" Then
                                PartLeadtime.Visible = True
                                PartLeadtime.CurrentFloatValue = CSng(strPartLeadtime)
                                PartLeadtime.Locked = True
                                PartLeadtime.CommonLocked = WeltaRia.CommonLock.Unlocked
                            End If
                        End If

                    End If
                End If

                ' PartNumber is shown even when no row matched, in which case it carries the
                ' contact text set just below.
                PartNumber.Visible = True
                ' When nothing is found, the contact text becomes the locked part number instead
                ' of an empty field.
                If ProfileFound = False Then
                    strPartNumber = "Part Not in Sharepoint - Contact Customer Service"
                    ProfileFound = True
                End If

                If Not PartNumber Is Nothing Then
                    PartNumber.CurrentStringValue = strPartNumber
                    PartNumber.Locked = True
                    PartNumber.CommonLocked = WeltaRia.CommonLock.Unlocked
                End If
                ' ProfileNumber is filled only when a catalog row or a sliding-door fixed number
                ' matched, not when the part number is the contact-text fallback.
                If PartNumberFound = True Then
                    ProfileNumber.Visible = True
                    If Not ProfileNumber Is Nothing Then
                        ProfileNumber.CurrentStringValue = strProfileNumber
                        ProfileNumber.Locked = True
                        ProfileNumber.CommonLocked = WeltaRia.CommonLock.Unlocked
                    End If
                End If

            End If
            ' These output questions are validated here inside the Attributes-table path and again
            ' at the end of the method.
            ValidateCurrentQuestion(PartNumber, Nothing)
            ValidateCurrentQuestion(BasePartNumber, Nothing)
            ValidateCurrentQuestion(ProfileNumber, Nothing)

            ValidateCurrentQuestion(PartMasterUOM, Nothing)
            ValidateCurrentQuestion(PartDescription, Nothing)
            ValidateCurrentQuestion(PartLeadtime, Nothing)

            'begin 11423 - use Unable to cut down equal to ""
            Dim CutDown As Boolean
            Dim UnableToCutDown As String
            CutDown = True
            strFilter = ""
            strSize = "No"
            strSQL = "SELECT Attr2 FROM Attributes WHERE "
            strSQL = strSQL & "AND Attr2 like  '%" & strMaterial & "::" & strADABE & "::" & strSize & "::'"
            strSQL = strSQL & " AND GroupID = 357"
            UnableToCutDown = strSQL
            Dim arrAttr As String() = Split(UnableToCutDown, "::")
            Dim arrAttr2 As String() = Split(strSQL, "::")
            Dim strCheckUOM As String = "No"

            If arrAttr2(2) = "Yes" Then
                CutDown = False
            End If

            If strFilter = "Yes" Then
                CutDown = False
            End If
            If Not Size Is Nothing And Not SpecifyPartLength Is Nothing And CutDown = False Then
                Size.Visible = False
                SpecifyPartLength.Visible = False
            Else
                Size.Visible = True
                SpecifyPartLength.Visible = True
            End If
            ValidateCurrentQuestion(SpecifyPartLength, Nothing)

            'end 11423
        End If

        If strStatus = "New" Then

            ' All answers start hidden, and only those the catalog supports are shown. The
            ' question itself stays hidden if none match.
            If Not Series Is Nothing Then Series.HideAllAnswers()

            ' UseBEValue picks between keying on the Associated Products column with a LIKE prefix
            ' and keying on the separate Series and Component Product columns. Set to False here,
            ' the column pair is what every query below uses.
            Dim UseBEValue As Boolean = False
            If UseBEValue = True Then
                strSQL = "SELECT [Associated Products] FROM [Milenix_CompParts_Weatherstrip]"
                strSQL = strSQL & " WHERE [Content Type] = '" & CSSharedFunctions.EscapeForSQL(ContentType) & "'"
                strSQL = strSQL & " GROUP BY [Associated Products]"
            Else
                ' GROUP BY returns each series once, so the answers are tested against a short
                ' list of distinct series names for this content type.
                strSQL = "SELECT [Series] FROM [Milenix_CompParts_Weatherstrip]"
                strSQL = strSQL & " WHERE [Content Type] = '" & CSSharedFunctions.EscapeForSQL(ContentType) & "'"
                strSQL = strSQL & " GROUP BY [Series]"
            End If

            objDataset = Nothing
            ' One query loads every distinct series for this content type. Each answer is then
            ' checked against those rows with a filter string, not with a query of its own.
            FillAttributeDataset(strSQL, objDataset)
            ' Series whose backend name contains Forgent, Teutonic, VistaLuxe or Vivante are
            ' skipped unless the client has the matching flag set above. "N/A" marks a skipped
            ' answer, so an answer whose own name is "N/A" is never shown.
            For Each objAnswer As Answer In Series.Answers

                strSeries = objAnswer.BackendName
                If strSeries.Contains("Forgent") And Forgent = False Then strSeries = "N/A"
                If strSeries.Contains("Teutonic") And isTeutonic = False Then strSeries = "N/A"
                If strSeries.Contains("VistaLuxe") And IsSingleHung = False Then strSeries = "N/A"
                If strSeries.Contains("Vivante") And IsDoubleHung = False Then strSeries = "N/A"
                If strSeries <> "N/A" Then
                    If UseBEValue = True Then
                        strFilter = "[Associated Products] LIKE '" & CSSharedFunctions.EscapeForSQL(strSeries) & "%'"
                    Else
                        ' The series column must equal the answer's backend name exactly; no
                        ' prefix or substring match is used in this path.
                        strFilter = "[Series] = '" & CSSharedFunctions.EscapeForSQL(strSeries) & "'"
                    End If
                    If ComponentPart_CheckIfAnswerValid(strFilter, objDataset) Then
                        HasSeries = True
                        objAnswer.Visible = True
                    End If
                End If
            Next
            If HasSeries = True Then Series.Visible = True
            ' Validation follows once visibility is settled, and the current backend value is read
            ' only after it. Each later query is therefore built from the answer left after
            ' validation.
            ValidateCurrentQuestion(Series, Nothing)

            ' Starts true, so Size and length are offered unless the part lookup clears it. It is
            ' cleared when PK_LookupAttribute supplies a part number for anything but screen
            ' weatherstrip, or when the part is marked Unable To Cut Down.
            Dim BSCGU As Boolean = True

            ' Read after validation, so this is the settled series. For single-board and from-unit
            ' orders it is overwritten with the unit's series name just below.
            Dim strSeriesValue As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Component Parts", "Component Series", True, "")

            If strSeriesValue = "Ultra Series" Then
                isUltra = True
            ElseIf strSeriesValue = "Heritage Series" Then
                isHeritage = True
            ElseIf strSeriesValue = "Classic Series" Then
                isClassic = True
            End If

            If Not SubCategory Is Nothing Then
                Call SubCategory.HideAllAnswers()
            End If

            Dim isFromUnit As Boolean = CSSharedFunctions.CC_IsComponentPartsFromUnit(SourceWindow)

            ' For single-board service and from-unit orders the series comes from the unit, and
            ' the Series question is cut down to that one answer.
            If isSingleBoard = True Or isFromUnit = True Then
                strSeriesValue = SourceWindow.SeriesName
            End If

            If isSingleBoard = True Or isFromUnit = True Then
                If Not Series Is Nothing Then
                    Call Series.HideAllAnswers()
                    ' Only the answer named by the unit's series is shown again, so no other
                    ' series can be picked for these orders.
                    Series.Answers.SetVisible(True, strSeriesValue)
                End If
            End If

            If UseBEValue = True Then
                strSQL = "SELECT [Associated Products] FROM [Milenix_CompParts_Weatherstrip]"
                strSQL = strSQL & " WHERE [Content Type] = '" & CSSharedFunctions.EscapeForSQL(ContentType) & "'"
                strSQL = strSQL & " AND [Associated Products] LIKE '" & CSSharedFunctions.EscapeForSQL(strSeriesValue) & "%'"
                strSQL = strSQL & " GROUP BY [Associated Products]"
            Else
                ' Products are listed for the chosen series only. With series "Ultra Series", the
                ' product answers are tested against the distinct Component Product values stored
                ' with that series.
                strSQL = "SELECT [Component Product] FROM [Milenix_CompParts_Weatherstrip]"
                strSQL = strSQL & " WHERE [Content Type] = '" & CSSharedFunctions.EscapeForSQL(ContentType) & "'"
                strSQL = strSQL & " AND [Series] = '" & CSSharedFunctions.EscapeForSQL(strSeriesValue) & "'"
                strSQL = strSQL & " GROUP BY [Component Product]"
            End If
            objDataset = Nothing

            FillAttributeDataset(strSQL, objDataset)
            For Each objAnswer As Answer In SubCategory.Answers
                strSubCat = objAnswer.BackendName
                ' An answer whose backend name is "N/A" is never shown in this step.
                If strSubCat <> "N/A" Then
                    If UseBEValue = True Then
                        strFilter = "[Associated Products] LIKE '" & CSSharedFunctions.EscapeForSQL(strSeriesValue & " " & strSubCat) & "%'"
                    Else
                        strFilter = "[Component Product] = '" & CSSharedFunctions.EscapeForSQL(strSubCat) & "'"
                    End If
                    If ComponentPart_CheckIfAnswerValid(strFilter, objDataset) Then
                        HasSubCat = True
                        objAnswer.Visible = True

                        If objAnswer.Visible = True Then
                            If ContentType = "Window Weatherstrip" Then
                                Select Case objAnswer.DisplayName
                                    ' Window weatherstrip hides every door product in this list,
                                    ' even when the catalog matched it.
                                    Case "Exterior Swinging Door",
                                        "VistaLuxe Exterior Swinging Door",
                                        "Sliding Door",
                                        "Folding Door",
                                        "Multi Slide Door",
                                        "Tilt-Slide Door",
                                        "Swinging Door",
                                        "Lift and Slide Door"
                                        objAnswer.Visible = False
                                End Select
                            Else
                                ' Door weatherstrip keeps only the door products listed here. The
                                ' matching Case does nothing, so those answers stay visible, and
                                ' Case Else hides every other product. A new door product has to
                                ' be added to both Case lists.
                                Select Case objAnswer.DisplayName
                                    Case "Exterior Swinging Door",
                                        "VistaLuxe Exterior Swinging Door",
                                        "Sliding Door",
                                        "Folding Door",
                                        "Multi Slide Door",
                                        "Tilt-Slide Door",
                                        "Swinging Door",
                                        "Lift and Slide Door"
                                    Case Else
                                        objAnswer.Visible = False
                                End Select
                            End If

                        End If

                    End If
                End If
            Next
            If HasSubCat = True Then SubCategory.Visible = True
            If Not SubCategory Is Nothing Then
                If WindowWeatherstrip = True Then
                    SubCategory.Answers.SetVisible(False, "Exterior Swinging Door")
                    SubCategory.Answers.SetVisible(False, "Sliding Door")

                End If
            End If

            ' Classic series hides multi slide, Old World Classic and both folding products.
            ' Heritage hides only multi slide and Old World Classic.
            If Not SubCategory Is Nothing Then
                If isClassic = True Then
                    SubCategory.Answers.SetVisible(False, "Multi Slide Door")
                    SubCategory.Answers.SetVisible(False, "Old World Classic")
                    SubCategory.Answers.SetVisible(False, "Folding Door")
                    SubCategory.Answers.SetVisible(False, "Folding Window")
                ElseIf isHeritage = True Then
                    SubCategory.Answers.SetVisible(False, "Multi Slide Door")
                    SubCategory.Answers.SetVisible(False, "Old World Classic")
                End If
            End If

            ' Validation follows the series-based exclusions, so a current product that was just
            ' hidden is settled before strSubCatBE is read.
            ValidateCurrentQuestion(SubCategory, Nothing)

            strSubCatBE = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Component Parts", "Component Product", True, "")

            ' Declared As Object and compared with strings; with Option Strict Off, the .contains
            ' calls below are bound at run time to String.Contains on the enum name.
            Dim strDefaultValue As Object

            ' Single-board service and from-unit orders take the product from the unit's
            ' ProductType, not from the Component Product answer.
            If isSingleBoard = True Or isFromUnit = True Then
                strDefaultValue = SourceWindow.ParentWindowset.BaseProductType.ToString
                strDefaultValue = SourceWindow.ParentWindowset.ProductType.ToString
                ' Enum names are mapped to the catalog's Component Product text, e.g. "DoubleHung"
                ' to "Double Hung" and "Awning" to "Awnings". Names containing SlidingDoor or
                ' StileAndRailDoor map to the two door products, and anything else is used
                ' unchanged.
                If strDefaultValue = "DoubleHung" Then
                    strDefaultValue = "Double Hung"
                ElseIf strDefaultValue = "SingleHung" Then
                    strDefaultValue = "Single Hung"
                ElseIf strDefaultValue = "Awning" Then
                    strDefaultValue = "Awnings"
                ElseIf strDefaultValue = "FrenchCasement" Then
                    strDefaultValue = "French Casement"
                ElseIf strDefaultValue.contains("SlidingDoor") Then
                    strDefaultValue = "Sliding Door"
                ElseIf strDefaultValue.contains("StileAndRailDoor") Then
                    strDefaultValue = "Exterior Swinging Door"
                End If
                ' The mapped product replaces the validated Component Product answer for every
                ' later key in this path.
                strSubCatBE = strDefaultValue
            End If

            ' The Component Product question is narrowed to the unit's product, so no other
            ' product can be picked.
            If isSingleBoard = True Or isFromUnit = True Then
                If Not SubCategory Is Nothing Then
                    Call SubCategory.HideAllAnswers()
                    SubCategory.Answers.SetVisible(True, strSubCatBE)
                End If
            End If

            ' Series and product joined with a space; "Ultra Series" and "Double Hung" give "Ultra
            ' Series Double Hung". It is used only as a prefix in the Associated Products LIKE
            ' filters.
            strSeriesBE = strSeriesValue & " " & strSubCatBE

            If strSubCatBE = "Double Hung" Then DoubleHung = True
            If strSubCatBE = "Single Hung" Then SingleHung = True
            If strSubCatBE = "Double Slider" Then DoubleSlider = True
            If strSubCatBE = "Single Slider" Then SingleSlider = True
            If strSubCatBE = "Triple Slider" Then TripleSlider = True
            If strSubCatBE = "Picture Slider" Then PictureSlider = True
            If strSubCatBE = "Casement" Then Casement = True
            ' "Awnings" with an s is the spelling produced by the product mapping above.
            If strSubCatBE = "Awnings" Then Awning = True
            If strSubCatBE = "Basement" Then Basement = True
            If strSubCatBE = "Sliding Door" Then SlidingDoor = True
            If strSubCatBE = "Multi Slide" Then MultiSlide = True
            If strSubCatBE = "Exterior Swinging Door" Then ExteriorSwingingDoor = True
            If strSubCatBE = "Folding Door" Then FoldingDoor = True
            If strSubCatBE = "Folding Window" Then FoldingWindow = True
            If strSubCatBE = "Folding Window" Or strSubCatBE = "Folding Door" Then SwingDoor = True
            If strSubCatBE = "Spring Conversion Kit" Then SpringConversionKit = True

            If Not SubAssembly Is Nothing Then
                SubAssembly.Answers.HideAllAnswers()

                ' Locations offered are those stored for the chosen series and product, one row
                ' per distinct location value.
                strSQL = "SELECT [This Part is Attached To or Associated With] FROM [Milenix_CompParts_Weatherstrip]"
                strSQL = strSQL & " WHERE [Content Type] = '" & CSSharedFunctions.EscapeForSQL(ContentType) & "'"
                If UseBEValue = True Then
                    strSQL = strSQL & " AND [Associated Products] LIKE '" & CSSharedFunctions.EscapeForSQL(strSeriesBE) & "%'"
                Else
                    strSQL = strSQL & " AND [Series] = '" & CSSharedFunctions.EscapeForSQL(strSeriesValue) & "'"
                    strSQL = strSQL & " AND [Component Product] = '" & CSSharedFunctions.EscapeForSQL(strSubCatBE) & "'"
                End If
                strSQL = strSQL & " GROUP BY [This Part is Attached To or Associated With]"
                objDataset = Nothing
                FillAttributeDataset(strSQL, objDataset)
                For Each objAnswer As Answer In SubAssembly.Answers
                    strSubAssy = objAnswer.BackendName
                    If strSubAssy <> "N/A" Then
                        strFilter = "[This Part is Attached To or Associated With] = '" & CSSharedFunctions.EscapeForSQL(strSubAssy) & "'"
                        If ComponentPart_CheckIfAnswerValid(strFilter, objDataset) Then
                            HasSubAssy = True
                            objAnswer.Visible = True
                        End If
                    End If
                Next
                If HasSubAssy = True Then SubAssembly.Visible = True
            End If
            ValidateCurrentQuestion(SubAssembly, Nothing)

            ' strLocation is the settled location and keys every remaining query together with
            ' series and product.
            strLocation = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Component Parts", "This Part is Attached To or Associated With", True, "")

            If Not ComponentProfile Is Nothing Then ComponentProfile.HideAllAnswers()
            strProfileNumber = ""
            Dim strProfileBehavior As String
            strProfileBehavior = "none"

            ' Joining the parts table to the weatherstrip table keeps only part numbers present in
            ' both. GROUP BY returns each profile once.
            strSQL = "SELECT [Profile] FROM [Milenix_CompParts] CP"
            strSQL = strSQL & " JOIN [Milenix_CompParts_Weatherstrip] CPW"
            strSQL = strSQL & " ON CP.[Part Number] = CPW.[Part Number]"

            ' Content Type, Series, Component Product and the location column are left unqualified
            ' in this join, so each must exist in only one of the two joined tables for the query
            ' to run.
            strSQL = strSQL & " WHERE [Content Type] = '" & CSSharedFunctions.EscapeForSQL(ContentType) & "'"
            If UseBEValue = True Then
                strSQL = strSQL & " AND [Associated Products] LIKE '" & CSSharedFunctions.EscapeForSQL(strSeriesBE) & "%'"
            Else
                strSQL = strSQL & " AND [Series] = '" & CSSharedFunctions.EscapeForSQL(strSeriesValue) & "'"
                strSQL = strSQL & " AND [Component Product] = '" & CSSharedFunctions.EscapeForSQL(strSubCatBE) & "'"
            End If
            strSQL = strSQL & " AND [Series] = '" & CSSharedFunctions.EscapeForSQL(strSeriesValue) & "'"
            strSQL = strSQL & " AND [Component Product] = '" & CSSharedFunctions.EscapeForSQL(strSubCatBE) & "'"
            strSQL = strSQL & " AND [This Part is Attached To or Associated With] = '" & CSSharedFunctions.EscapeForSQL(strLocation) & "'"
            strSQL = strSQL & " GROUP BY [Profile]"

            objDataset = Nothing

            FillAttributeDataset(strSQL, objDataset)

            ' strProfileNumber is not reset for each answer. Once any profile has matched, the
            ' substitution rules below also run for every later answer in the list, matched or
            ' not.
            For Each objAnswer As Answer In ComponentProfile.Answers
                strProfile = objAnswer.BackendName
                If strProfile <> "N/A" Then
                    strFilter = "[Profile] = '" & CSSharedFunctions.EscapeForSQL(strProfile) & "'"
                    If ComponentPart_CheckIfAnswerValid(strFilter, objDataset) Then
                        strProfileNumber = strProfile
                        HasProfiles = True
                        ComponentProfile.Visible = True
                        objAnswer.Visible = True
                    End If
                End If

                If strProfileNumber <> "" Then

                    If Not ComponentProfile Is Nothing And ComponentProfile.Visible = True Then
                        If strSubCatBE = "Sliding Door" Then
                            ' On sliding doors, a matched generic code is hidden and the named
                            ' accessory answers for the chosen location are shown in its place.
                            ' The codes are compared by DisplayName.
                            If objAnswer.DisplayName = "BFMGP" Then
                                ComponentProfile.Answers.SetVisible(False, "BFMGP")
                                strProfileBehavior = "BFMGP"
                                If strLocation = "Sill" Then
                                    ComponentProfile.Answers.SetVisible(True, "4-WIDE ASTRAGAL SILL END PLUG")
                                    ComponentProfile.Answers.SetVisible(True, "PARTING STOP FOAM PLUG")
                                ElseIf strLocation = "Frame" Or strLocation = "Panel" Then
                                    ComponentProfile.Answers.SetVisible(True, "PARTING STOP FOAM PLUG")
                                ElseIf strLocation = "Astragal" Then
                                    ' At Astragal the answer is relabelled instead of swapped.
                                    ' After the rename it no longer matches "BFMGP" in these
                                    ' DisplayName checks.
                                    objAnswer.DisplayName = "4-WIDE ASTRAGAL SILL END PLUG"
                                End If
                            ElseIf objAnswer.DisplayName = "BHDGP" Then
                                ComponentProfile.Answers.SetVisible(False, "BHDGP")
                                strProfileBehavior = "BHDGP"
                                ' At Frame the code stays hidden with no replacement, and Continue
                                ' For moves on to the next answer.
                                If strLocation = "Frame" Then Continue For
                                ' At Sill the dust block assembly replaces BHDGP; at any location
                                ' other than Frame and Sill, the code stays hidden with no
                                ' replacement.
                                If strLocation = "Sill" Then ComponentProfile.Answers.SetVisible(True, "DUST BLOCK ASSEMBLY")
                            ElseIf objAnswer.DisplayName = "BFMSL" Then
                                ComponentProfile.Answers.SetVisible(False, "BFMSL")
                                strProfileBehavior = "BFMSL"
                                ' BFMSL is hidden at every location and replaced only at Sill, by
                                ' the center sill plug.
                                If strLocation = "Sill" Then ComponentProfile.Answers.SetVisible(True, "CENTER SILL PLUG")
                            ElseIf objAnswer.DisplayName = "BSCGU" Then
                                ComponentProfile.Answers.SetVisible(False, "BSCGU")
                                strProfileBehavior = "BSCGU"
                                ' BSCGU is replaced by the screen weatherstrip answer only when
                                ' the location is Screen.
                                If strLocation = "Screen" Then ComponentProfile.Answers.SetVisible(True, "WEATHERSTRIP FOR SLIDING SCREEN")
                            Else
                                strProfileBehavior = objAnswer.DisplayName
                            End If
                        ElseIf strSubCatBE = "Exterior Swinging Door" Then
                            If strLocation = "Sill" Then
                                ' On exterior swinging doors the replacement depends on both the
                                ' code and the location. Codes not listed for a location stay as
                                ' matched.
                                If objAnswer.DisplayName = "BFMSL" Then
                                    ComponentProfile.Answers.SetVisible(False, "BFMSL")
                                    strProfileBehavior = "BFMSL"
                                    If strLocation = "Sill" Then ComponentProfile.Answers.SetVisible(True, "CENTER SILL PLUG")
                                ElseIf objAnswer.DisplayName = "BFMTD" Then
                                    ComponentProfile.Answers.SetVisible(False, "BFMTD")
                                    strProfileBehavior = "BFMTD"
                                    If strLocation = "Sill" Then ComponentProfile.Answers.SetVisible(True, "ASTRAGAL GASKET")
                                End If
                            ElseIf strLocation = "Astragal" Then
                                ' At Astragal six codes have replacements, each swapping the
                                ' generic code for one named accessory answer.
                                If objAnswer.DisplayName = "BFMMD" Then
                                    ComponentProfile.Answers.SetVisible(False, "BFMMD")
                                    strProfileBehavior = "BFMMD"
                                    ComponentProfile.Answers.SetVisible(True, "ASTRAGAL FOAM PAD")
                                ElseIf objAnswer.DisplayName = "BFMTD" Then
                                    ComponentProfile.Answers.SetVisible(False, "BFMTD")
                                    strProfileBehavior = "BFMTD"
                                    ComponentProfile.Answers.SetVisible(True, "ACTIVE ASTRAGAL PAD")
                                ElseIf objAnswer.DisplayName = "BHDDR" Then
                                    ComponentProfile.Answers.SetVisible(False, "BHDDR")
                                    strProfileBehavior = "BHDDR"
                                    ComponentProfile.Answers.SetVisible(True, "ADJUSTABLE SILL DUST PAD")
                                ElseIf objAnswer.DisplayName = "BHDTD" Then
                                    ComponentProfile.Answers.SetVisible(False, "BHDTD")
                                    strProfileBehavior = "BHDTD"
                                    ComponentProfile.Answers.SetVisible(True, "ASTRAGAL SILL BLOCK")
                                ElseIf objAnswer.DisplayName = "BFMGP" Then
                                    ComponentProfile.Answers.SetVisible(False, "BFMGP")
                                    strProfileBehavior = "BFMGP"
                                    ComponentProfile.Answers.SetVisible(True, "4-WIDE ASTRAGAL SILL END PLUG")
                                ElseIf objAnswer.DisplayName = "BFMXM" Then
                                    ComponentProfile.Answers.SetVisible(False, "BFMXM")
                                    strProfileBehavior = "BFMXM"
                                    ComponentProfile.Answers.SetVisible(True, "ASTRAGAL END PAD")
                                End If
                            ElseIf strLocation = "Frame" Then
                                ' At Frame only BFMDR and BFMMD are swapped; BWSAC and any other
                                ' code stay as their match left them.
                                If objAnswer.DisplayName = "BFMDR" Then
                                    ComponentProfile.Answers.SetVisible(False, "BFMDR")
                                    strProfileBehavior = "BFMDR"
                                    ComponentProfile.Answers.SetVisible(True, "CORNER PAD PILE H/SILL")
                                ElseIf objAnswer.DisplayName = "BFMMD" Then
                                    ComponentProfile.Answers.SetVisible(False, "BFMMD")
                                    strProfileBehavior = "BFMMD"
                                    ComponentProfile.Answers.SetVisible(True, "WSTP PILE CLEAR FIN")
                                ElseIf objAnswer.DisplayName = "BWSAC" Then
                                End If
                                ' Begin  - CGO-35903
                            ElseIf strLocation = "Panel" Then


                                If objAnswer.DisplayName = "BFMDR" Then
                                    ComponentProfile.Answers.SetVisible(False, "BFMDR")
                                    strProfileBehavior = "BFMDR"
                                    ComponentProfile.Answers.SetVisible(True, "CORNER PAD PILE H/SILL")
                                ElseIf objAnswer.DisplayName = "BFMXM" Then
                                    ComponentProfile.Answers.SetVisible(False, "BFMXM")
                                    strProfileBehavior = "BFMXM"
                                    ComponentProfile.Answers.SetVisible(True, "ASTRAGAL END PAD")
                                ElseIf objAnswer.DisplayName = "BWSAC" And strSeriesValue <> "VistaLuxe Collection" Then
                                    ComponentProfile.Answers.SetVisible(False, "BWSAC")
                                    strProfileBehavior = "BWSAC"
                                    ComponentProfile.Answers.SetVisible(True, "K-DOOR SWEEP")
                                End If
                            End If
                        ElseIf strSubCatBE.Contains("Double Hung") Or strSubCatBE.Contains("Single Hung") Then
                            If objAnswer.DisplayName = "BFMDH" Then
                                ' On double and single hung products BFMDH is hidden. At Frame or
                                ' Jambliner it is replaced by the listed end caps, plugs and pads;
                                ' at other locations nothing replaces it.
                                ComponentProfile.Answers("BFMDH").Visible = False
                                If strLocation = "Frame" Then

                                    'Begin - CGO-34806

                                    ComponentProfile.Answers.SetVisible(True, "JAMBLINER BOTTOM END CAP (L/R)")
                                    ComponentProfile.Answers.SetVisible(True, "FOAM DUST PLUG")
                                    ComponentProfile.Answers.SetVisible(True, "FOAM JAMBLINER ENDCAP")
                                    ComponentProfile.Answers.SetVisible(True, "PAD PILE")
                                    ComponentProfile.Answers.SetVisible(True, "JAMBLINER END PAD")
                                    ComponentProfile.Answers.SetVisible(True, "FOAM PLUG (DH / CS)")
                                    ComponentProfile.Answers.SetVisible(True, "END PAD (SH / SLIDER)")

                                    'End  - CGO-34806

                                ElseIf strLocation = "Jambliner" Then
                                    ComponentProfile.Answers.SetVisible(True, "CENTER JAMBLINER PLUG")
                                    ComponentProfile.Answers.SetVisible(True, "CHECKRAIL END PAD (LEFT)") 'CGO-34806
                                    ComponentProfile.Answers.SetVisible(True, "CHECKRAIL END PAD (RIGHT)") 'CGO-34806
                                End If
                            End If
                        End If

                    End If
                End If

            Next

            If Not ComponentProfileObsoleteHelper Is Nothing Then
                If Not ComponentProfile.CurrentAnswer Is Nothing Then
                    If ComponentProfile.CurrentAnswer.Visible = False Then
                        ' If filtering has just hidden a current choice of B5013 or B5041, its
                        ' backend name is copied into the helper question. This runs before the
                        ' profile question is validated, while CurrentAnswer still holds the old
                        ' choice.
                        Select Case ComponentProfile.CurrentAnswerBackendName
                            Case "B5013", "B5041"
                                ComponentProfileObsoleteHelper.CurrentStringValue = ComponentProfile.CurrentAnswerBackendName
                        End Select
                    End If
                End If
            End If
            ValidateCurrentQuestion(ComponentProfile, Nothing)

            ' strProfile is the validated profile and keys the color, material, ADA and
            ' part-number queries that follow.
            strProfile = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Component Parts", "Component Profile", True, "")
            'begin 11143
            Dim HasColorValue As Boolean
            HasColor = False
            HasColorValue = False
            If Not Color Is Nothing Then
                Color.Answers.HideAllAnswers()

                For Each objAnswer As Answer In Color.Answers

                    strColor = objAnswer.BackendName

                    ' For screen weatherstrip every Color answer is tested as Black, so the color
                    ' answers all pass or all fail together.
                    If strProfile = "WEATHERSTRIP FOR SLIDING SCREEN" Then
                        strColor = "Black"
                    End If

                    ' Each color answer is checked against the distinct colors for the chosen
                    ' location and profile.
                    strSQL = "SELECT [Color] FROM [Milenix_CompParts] CP"
                    strSQL = strSQL & " JOIN [Milenix_CompParts_Weatherstrip] CPW"
                    strSQL = strSQL & " ON CP.[Part Number] = CPW.[Part Number]"
                    strSQL = strSQL & " WHERE [Content Type] = '" & CSSharedFunctions.EscapeForSQL(ContentType) & "'"
                    If UseBEValue = True Then
                        strSQL = strSQL & " AND [Associated Products] LIKE '" & CSSharedFunctions.EscapeForSQL(strSeriesBE) & "%'"
                    Else
                        strSQL = strSQL & " AND [Series] = '" & CSSharedFunctions.EscapeForSQL(strSeriesValue) & "'"
                        strSQL = strSQL & " AND [Component Product] = '" & CSSharedFunctions.EscapeForSQL(strSubCatBE) & "'"

                    End If
                    strSQL = strSQL & " AND [This Part is Attached To or Associated With] = '" & CSSharedFunctions.EscapeForSQL(strLocation) & "'"
                    strSQL = strSQL & " AND [Profile] = '" & CSSharedFunctions.EscapeForSQL(strProfile) & "'"
                    strSQL = strSQL & " GROUP BY [Color]"
                    objDataset = Nothing
                    FillAttributeDataset(strSQL, objDataset)

                    If ContentType <> "" Then
                        HasColorValue = True
                        ' A color answer whose backend name is "N/A" is never shown.
                        If strColor <> "N/A" Then
                            strFilter = "[Color] = '" & CSSharedFunctions.EscapeForSQL(strColor) & "'"
                            If ComponentPart_CheckIfAnswerValid(strFilter, objDataset) Then
                                HasColor = True
                                objAnswer.Visible = True
                            End If
                        End If
                    End If


                Next
                If HasColor And HasColorValue Then Color.Visible = True
            End If
            ValidateCurrentQuestion(Color, Nothing)

            'end 11143
            HasMaterial = False
            strMaterialValue = ""
            ' Color is read again after validation, so the "Black" used above for screen
            ' weatherstrip applies only to the visibility test, not to this value.
            strColor = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Component Parts", "Color", True, "")

            If Not Material Is Nothing Then
                strSQL = "SELECT [Material] FROM [Milenix_CompParts] CP"
                strSQL = strSQL & " JOIN [Milenix_CompParts_Weatherstrip] CPW"
                strSQL = strSQL & " ON CP.[Part Number] = CPW.[Part Number]"
                strSQL = strSQL & " WHERE [Content Type] = '" & CSSharedFunctions.EscapeForSQL(ContentType) & "'"
                If UseBEValue = True Then
                    strSQL = strSQL & " AND [Associated Products] LIKE '" & CSSharedFunctions.EscapeForSQL(strSeriesBE) & "%'"
                Else
                    strSQL = strSQL & " AND [Series] = '" & CSSharedFunctions.EscapeForSQL(strSeriesValue) & "'"
                    strSQL = strSQL & " AND [Component Product] = '" & CSSharedFunctions.EscapeForSQL(strSubCatBE) & "'"

                End If
                strSQL = strSQL & " AND [This Part is Attached To or Associated With] = '" & CSSharedFunctions.EscapeForSQL(strLocation) & "'"
                strSQL = strSQL & " AND [Profile] = '" & CSSharedFunctions.EscapeForSQL(strProfile) & "'"
                strSQL = strSQL & " AND [Color] = '" & CSSharedFunctions.EscapeForSQL(strColor) & "'"
                strSQL = strSQL & " GROUP BY [Material]"
                objDataset = Nothing
                FillAttributeDataset(strSQL, objDataset)

                ' Shown before the rows are checked, so the question stays visible even when no
                ' material matches.
                Material.Visible = True
                Material.HideAllAnswers()
                If Not objDataset Is Nothing Then
                    For Each objDataRow As DataRow In objDataset.Rows
                        ' Material is picked from the catalog, not by the user. The last row
                        ' returned wins, and an empty Material in the last row clears HasMaterial
                        ' even if earlier rows had a value. The query has no ORDER BY, so with
                        ' several materials the row order decides which one is kept.
                        strMaterial = objDataRow.Item("Material").ToString
                        If strMaterial <> "" Then
                            HasMaterial = True
                            strMaterialValue = strMaterial
                        Else
                            HasMaterial = False
                        End If
                    Next
                End If
                If HasMaterial = True And Not Material Is Nothing And Not strMaterialValue Is Nothing Then
                    ' The found material becomes the answer and is marked Locked.
                    Material.Answers.SetVisible(True, strMaterialValue)
                    Material.CurrentStringValue = strMaterialValue
                    Material.Locked = True
                    ' Locked is set while CommonLocked is Unlocked; the same pairing is used for
                    ' every part field this method fills in.
                    Material.CommonLocked = WeltaRia.CommonLock.Unlocked
                End If
            End If
            ValidateCurrentQuestion(Material, Nothing)

            ' If no material was found, this is whatever value validation left on the Material
            ' question, and that value keys the ADA query.
            strMaterial = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Component Parts", "Material", True, "")

            If Not ADA Is Nothing Then
                ADA.Answers.HideAllAnswers()
                ' ADA answers are limited by every earlier choice, including the material set
                ' above.
                strSQL = "SELECT [ADA Universal Design Approved] FROM [Milenix_CompParts] CP"
                strSQL = strSQL & " JOIN [Milenix_CompParts_Weatherstrip] CPW"
                strSQL = strSQL & " ON CP.[Part Number] = CPW.[Part Number]"
                strSQL = strSQL & " WHERE [Content Type] = '" & CSSharedFunctions.EscapeForSQL(ContentType) & "'"
                If UseBEValue = True Then
                    strSQL = strSQL & " AND [Associated Products] LIKE '" & CSSharedFunctions.EscapeForSQL(strSeriesBE) & "%'"
                Else
                    strSQL = strSQL & " AND [Series] = '" & CSSharedFunctions.EscapeForSQL(strSeriesValue) & "'"
                    strSQL = strSQL & " AND [Component Product] = '" & CSSharedFunctions.EscapeForSQL(strSubCatBE) & "'"
                End If
                strSQL = strSQL & " AND [This Part is Attached To or Associated With] = '" & CSSharedFunctions.EscapeForSQL(strLocation) & "'"
                strSQL = strSQL & " AND [Profile] = '" & CSSharedFunctions.EscapeForSQL(strProfile) & "'"
                strSQL = strSQL & " AND [Color] = '" & CSSharedFunctions.EscapeForSQL(strColor) & "'"
                strSQL = strSQL & " AND [Material] = '" & CSSharedFunctions.EscapeForSQL(strMaterial) & "'"
                strSQL = strSQL & " GROUP BY [ADA Universal Design Approved]"
                objDataset = Nothing
                FillAttributeDataset(strSQL, objDataset)
                ' Each ADA answer is kept only when its backend name equals one of the distinct
                ' ADA values returned for the full key.
                For Each objAnswer As Answer In ADA.Answers
                    strADA = objAnswer.BackendName
                    If strADA <> "N/A" Then
                        strFilter = "[ADA Universal Design Approved] = '" & CSSharedFunctions.EscapeForSQL(strADA) & "'"
                        If ComponentPart_CheckIfAnswerValid(strFilter, objDataset) Then
                            HasADA = True
                            objAnswer.Visible = True
                        End If
                    End If
                Next
                'begin 11143
                If HasADA = True Then ADA.Visible = True
            End If
            ValidateCurrentQuestion(ADA, Nothing)

            ' Quantity is always shown in this path.
            If Not Quantity Is Nothing Then Quantity.Visible = True
            ValidateCurrentQuestion(Quantity, Nothing)

            Dim strADABE As String
            ' strADABE is the settled ADA answer and is the last column matched by the part-number
            ' query.
            strADABE = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Component Parts", "ADA Universal Design Approved", True, "")

            Dim dblLength As Single
            ' Read straight from the question group by name, not through the SpecifyPartLength
            ' parameter. It is read before the Size and length questions are re-shown further
            ' down, so it holds the value from before this pass.
            dblLength = SourceWindow.QuestionGroups("Component Parts").Questions("Specify Part Length").CurrentFloatValue

            Dim strPartNumber As String
            strPartNumber = ""

            ' Both Nothing checks pass after the early exits at the top, so this block runs on
            ' every pass through the catalog path.
            If Not PartNumber Is Nothing And Not BasePartNumber Is Nothing Then
                PartNumber.Answers.HideAllAnswers()
                BasePartNumber.Answers.HideAllAnswers()

                Dim HasPartNumber As Boolean
                Dim HasProfile As Boolean
                HasPartNumber = False
                HasProfile = False
                ' Part number and profile are selected together; the length filter and ordering
                ' appended below decide which single row is used.
                strSQL = "SELECT CP.[Part Number], [Profile] FROM [Milenix_CompParts] CP"
                strSQL = strSQL & " JOIN [Milenix_CompParts_Weatherstrip] CPW"
                strSQL = strSQL & " ON CP.[Part Number] = CPW.[Part Number]"
                ' Rows with an empty part number are excluded, so row 0 always has one.
                strSQL = strSQL & " WHERE CP.[Part Number] <> ''"
                strSQL = strSQL & " AND [Content Type] = '" & CSSharedFunctions.EscapeForSQL(ContentType) & "'"
                If UseBEValue = True Then
                    strSQL = strSQL & " AND [Associated Products] LIKE '" & CSSharedFunctions.EscapeForSQL(strSeriesBE) & "%'"
                Else
                    strSQL = strSQL & " AND [Series] = '" & CSSharedFunctions.EscapeForSQL(strSeriesValue) & "'"
                    strSQL = strSQL & " AND [Component Product] = '" & CSSharedFunctions.EscapeForSQL(strSubCatBE) & "'"
                End If
                strSQL = strSQL & " AND [This Part is Attached To or Associated With] = '" & CSSharedFunctions.EscapeForSQL(strLocation) & "'"
                strSQL = strSQL & " AND [Profile] = '" & CSSharedFunctions.EscapeForSQL(strProfile) & "'"
                strSQL = strSQL & " AND [Color] = '" & CSSharedFunctions.EscapeForSQL(strColor) & "'"
                strSQL = strSQL & " AND [Material] = '" & CSSharedFunctions.EscapeForSQL(strMaterial) & "'"
                strSQL = strSQL & " AND [ADA Universal Design Approved] = '" & CSSharedFunctions.EscapeForSQL(strADABE) & "'"

                'CGO-38242	PK 16.83 [Milenix PELVORIO Error]: Astragal Gasket - CLW High Traffic Black - 63" ***

                'CGO-39892
                Dim dblADASpecifyPartLength As Single = dblLength

                ' oSize is Object; with Option Strict Off, the comparison with "Lineal Feet" is
                ' resolved at run time as a string comparison.
                Dim oSize As Object = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Component Parts", "Size", True, "")

                If oSize = "Lineal Feet" Then
                    ' Lengths in this query are compared in inches, so a Lineal Feet entry is
                    ' multiplied by 12; 5.25 feet becomes 63 inches. With no length entered the
                    ' value is 0, and every length passes the filter below.
                    dblADASpecifyPartLength *= 12
                End If

                ' The connection type of the window's data access decides which SQL dialect is
                ' appended; everything built before this is common to both.
                If SourceWindow.DataAccess.DataAccessSQLConnectionType = SQLConnectionType.Access Then
                    ' Keeps parts at least as long as the requested length, plus parts whose
                    ' length is blank or 0. Rows sort by length ascending and only row 0 is used,
                    ' so a zero-length part wins over any fixed length. Example: a request of 63
                    ' with lengths 0, 72 and 96 picks the 0 row. With lengths 48, 72 and 96, the
                    ' 48 is dropped and 72 is picked.
                    strSQL = strSQL & " AND (IFNULL(CAST([Component Part Length] as float), 0) >= " & dblADASpecifyPartLength & " OR "
                    strSQL = strSQL & "IFNULL(CAST([Component Part Length] as float), 0) = 0)"
                    strSQL = strSQL & " ORDER BY "
                    strSQL = strSQL & "IFNULL(CAST([Component Part Length] as float), 0) ASC"
                Else
                    ' On SQL Server, TRY_CAST turns a non-numeric length into NULL instead of
                    ' failing the query, and ISNULL then makes it 0. Such rows count as having no
                    ' fixed length. The Access branch above applies the same rule with IFNULL and
                    ' CAST.
                    strSQL = strSQL & " AND (ISNULL(TRY_CAST([Component Part Length] as float), 0) >= " & dblADASpecifyPartLength & " OR "
                    strSQL = strSQL & "ISNULL(TRY_CAST([Component Part Length] as float), 0) = 0)"
                    strSQL = strSQL & " ORDER BY "
                    strSQL = strSQL & "ISNULL(TRY_CAST([Component Part Length] as float), 0) ASC"
                End If


                objDataset = Nothing

                FillAttributeDataset(strSQL, objDataset)
                If Not objDataset Is Nothing Then
                    ' With no qualifying row, strPartNumber stays empty and strProfileNumber keeps
                    ' the last profile matched in the profile loop.
                    If objDataset.Rows.Count > 0 Then
                        HasPartNumber = True
                        HasProfile = True
                        ' Only the first row is used, which is the shortest qualifying length
                        ' under the ordering below.
                        strPartNumber = objDataset.Rows(0).Item("Part Number").ToString
                        strProfileNumber = objDataset.Rows(0).Item("Profile").ToString
                    End If
                End If
                Dim strProfileNumberFromPK As String = ""
                ' A non-empty result here replaces the part number taken from the catalog query.
                ' For every profile except screen weatherstrip it also clears BSCGU, which skips
                ' the Size and length block below.
                strProfileNumberFromPK = CommonConstants.PK_LookupAttribute(SourceWindow, "342", ContentType, strProfile, "-")

                If strProfileNumberFromPK <> "" Then
                    HasPartNumber = True
                    strPartNumber = strProfileNumberFromPK
                    BSCGU = False
                    '*** CGO-13495
                    If strProfile = "WEATHERSTRIP FOR SLIDING SCREEN" Then
                        ' Screen weatherstrip keeps BSCGU true, so sizing stays available, and its
                        ' color becomes "Black" for the cut-down lookup keyed by color below;
                        ' strProfile is set to "BSCGU".
                        BSCGU = True
                        strColor = "Black"
                        strProfile = "BSCGU"
                    End If
                    '*** End - CGO-13495
                End If

                ' The same number goes to BasePartNumber and to the locked PartNumber. This is
                ' repeated below, after the size questions are settled.
                If HasPartNumber = True Then
                    If Not BasePartNumber Is Nothing Then BasePartNumber.CurrentStringValue = strPartNumber
                    If Not PartNumber Is Nothing Then
                        PartNumber.CurrentStringValue = strPartNumber
                        PartNumber.Locked = True
                        PartNumber.CommonLocked = WeltaRia.CommonLock.Unlocked

                        Dim arrOtherData As String() = Split(CSSharedFunctions.PKOtherPartData(SourceWindow, strPartNumber), "|")
                    End If
                End If
                ' When neither the catalog nor PK_LookupAttribute gave a number, the contact text
                ' becomes the part number and HasPartNumber is set, so the fill-in block below
                ' still runs with it.
                If Not HasPartNumber Then
                    strPartNumber = "Part Not in Sharepoint - Contact Customer Service"
                    HasPartNumber = True
                End If

                If Not PartNumber Is Nothing Then
                    PartNumber.CurrentStringValue = strPartNumber
                    PartNumber.Locked = True
                    PartNumber.CommonLocked = WeltaRia.CommonLock.Unlocked
                End If
                ' Validated here, before the cut-down lookup, and again at the end of the method.
                ValidateCurrentQuestion(PartNumber, Nothing)
                ValidateCurrentQuestion(BasePartNumber, Nothing)

                Dim strSpecifyPartLength As String
                strSpecifyPartLength = ""
                strSQL = "SELECT [Unable To Cut Down] FROM [Milenix_CompParts_Weatherstrip]"
                strSQL = strSQL & " WHERE [Content Type] = '" & CSSharedFunctions.EscapeForSQL(ContentType) & "'"
                ' Keyed on the part number chosen above and the current color, which is Black for
                ' screen weatherstrip.
                strSQL = strSQL & " AND [Part Number] = '" & CSSharedFunctions.EscapeForSQL(strPartNumber) & "'"
                If UseBEValue = True Then
                    strSQL = strSQL & " AND [Associated Products] LIKE '" & CSSharedFunctions.EscapeForSQL(strSeriesBE) & "%'"
                Else
                    strSQL = strSQL & " AND [Series] = '" & CSSharedFunctions.EscapeForSQL(strSeriesValue) & "'"
                    strSQL = strSQL & " AND [Component Product] = '" & CSSharedFunctions.EscapeForSQL(strSubCatBE) & "'"
                End If
                strSQL = strSQL & " AND [This Part is Attached To or Associated With] = '" & CSSharedFunctions.EscapeForSQL(strLocation) & "'"
                strSQL = strSQL & " AND [Color] = '" & CSSharedFunctions.EscapeForSQL(strColor) & "'"
                strSQL = strSQL & " GROUP BY [Unable To Cut Down]"
                FillAttributeDataset(strSQL, objDataset)
                ' Size is made visible with all answers hidden before the cut-down check. When the
                ' check blocks sizing, the question is left visible with no answers.
                Size.Visible = True
                Size.HideAllAnswers()
                ' The filter value is the literal "Yes"; any other value, blank included, leaves
                ' sizing on.
                strFilter = "[Unable To Cut Down] = '" & CSSharedFunctions.EscapeForSQL("Yes") & "'"
                ' Any catalog row marked Yes for the chosen part turns the Size and length block
                ' off. A part that cannot be cut down gets no size answers or length entry on this
                ' pass.
                If ComponentPart_CheckIfAnswerValid(strFilter, objDataset) Then
                    BSCGU = False
                End If

                ' BSCGU reaches here true only when PK_LookupAttribute gave nothing or the profile
                ' is screen weatherstrip, and the part is not marked Unable To Cut Down.
                If BSCGU = True Then
                    If Not Size Is Nothing _
                        AndAlso (Not Size.Answers("Specify in Inches") Is Nothing _
                        And Not Size.Answers("Lineal Feet") Is Nothing) Then

                        Size.Answers.HideAllAnswers()
                        Size.Visible = True

                        Size.Answers.SetVisible(True, "Specify in Inches")
                        Size.Answers.SetVisible(True, "Lineal Feet")
                    End If
                    ValidateCurrentQuestion(Size, Nothing)

                    'Begin CGO-34904
                    Dim strSizeValue As String

                    ' Size is read after validation, so the length entry below follows the settled
                    ' size answer.
                    strSizeValue = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Component Parts", "Size", True, "")
                    'End CGO-34904

                    If Not SpecifyPartLength Is Nothing And strSizeValue = "Specify in Inches" Or strSizeValue = "Lineal Feet" Then
                        ' And binds tighter than Or, so "Lineal Feet" alone is enough to show the
                        ' length entry, while "Specify in Inches" also needs SpecifyPartLength to
                        ' be present.
                        SpecifyPartLength.Visible = True
                    End If
                End If
                ' SpecifyPartLength is validated whether or not it was shown; when BSCGU is false
                ' nothing in this pass makes it visible.
                ValidateCurrentQuestion(SpecifyPartLength, Nothing)

                If HasPartNumber = True Then
                    PartNumber.Visible = True
                    If Not BasePartNumber Is Nothing Then BasePartNumber.CurrentStringValue = strPartNumber
                    If Not PartNumber Is Nothing Then
                        PartNumber.CurrentStringValue = strPartNumber
                        PartNumber.Locked = True
                        PartNumber.CommonLocked = WeltaRia.CommonLock.Unlocked

                        Dim arrOtherData As String() = Split(CSSharedFunctions.PKOtherPartData(SourceWindow, strPartNumber), "|")

                        ' PKOtherPartData returns "|"-separated fields: 0 is the description, 1
                        ' the unit of measure, 3 the lead time. UBound > 0 guards field 1. UBound
                        ' > 3 needs five fields, so "A|B|C|D" fills the description and unit but
                        ' not the lead time.
                        If UBound(arrOtherData) > 0 Then
                            Dim strpartMasterUOM As String = Trim(arrOtherData(1))
                            ' Part 5145370 always gets "EA - Each" as its unit, whatever the part
                            ' data says.
                            If strPartNumber = "5145370" Then
                                strpartMasterUOM = "EA - Each"
                            End If

                            ' Both "UNKNOWN" and an empty unit leave PartMasterUOM as it was,
                            ' neither shown nor overwritten.
                            If strpartMasterUOM <> "UNKNOWN" And strpartMasterUOM <> "" Then
                                PartMasterUOM.Visible = True
                                PartMasterUOM.CurrentStringValue = strpartMasterUOM
                                PartMasterUOM.Locked = True
                                PartMasterUOM.CommonLocked = WeltaRia.CommonLock.Unlocked
                            End If
                        End If

                        If UBound(arrOtherData) > 0 Then
                            Dim strPartDescription As String = Trim(arrOtherData(0))
                            ' The description follows the same rule as the unit: "UNKNOWN" or
                            ' empty leaves PartDescription untouched.
                            If strPartDescription <> "UNKNOWN" And strPartDescription <> "" Then
                                PartDescription.Visible = True
                                PartDescription.CurrentStringValue = strPartDescription
                                PartDescription.Locked = True
                                PartDescription.CommonLocked = WeltaRia.CommonLock.Unlocked
                            End If

                            'CGO-42291 - CGO-42119 - CGO-43191
                            ProfileNumber.Visible = False
                            'End  CGO-42291 - CGO-42119 - CGO-43191

                            If UBound(arrOtherData) > 3 Then
                                Dim strPartLeadtime As String = Trim(arrOtherData(3))
                                ' "UNKNOWN" and "0" leave the lead time unset. Any other text must
                                ' be numeric, because CSng raises InvalidCastException otherwise,
                                ' including for an empty field.
                                If strPartLeadtime <> "UNKNOWN" And strPartLeadtime <> "0" Then
                                    PartLeadtime.Visible = True
                                    PartLeadtime.CurrentFloatValue = CSng(strPartLeadtime)
                                    PartLeadtime.Locked = True
                                    PartLeadtime.CommonLocked = WeltaRia.CommonLock.Unlocked
                                End If
                            End If

                        End If
                    End If
                End If
            End If

        End If

        ' These run on every path that gets past the early exits, so the output questions are
        ' validated even when no part lookup was done.
        ValidateCurrentQuestion(PartNumber, Nothing)
        ValidateCurrentQuestion(BasePartNumber, Nothing)
        ValidateCurrentQuestion(ProfileNumber, Nothing)

        ValidateCurrentQuestion(PartMasterUOM, Nothing)
        ValidateCurrentQuestion(PartDescription, Nothing)
        ValidateCurrentQuestion(PartLeadtime, Nothing)

    End Sub

End Class
