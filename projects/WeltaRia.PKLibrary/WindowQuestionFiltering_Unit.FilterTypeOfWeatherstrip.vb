' Narrows what the user may pick on a unit's part-order questions: weatherstrip type, component
' part number, part quantity, box quantity and paint color. Each routine returns at once when its
' question is Nothing. Otherwise it reads the current back-end answers of other questions on the
' same window and switches answer or question visibility, either by fixed answer names or by
' asking CommonConstants.PK_LookupAttribute per answer. Every routine that gets past its guard
' ends with ValidateCurrentQuestion, so it runs after all the visibility changes are made. The
' result depends on the other questions' values at call time.
Imports WeltaRia

Partial Public Class WindowQuestionFiltering_Unit
    Inherits VSAPKLibrary

#Region " FilterTypeOfWeatherstrip() "

    ''' <summary>
    ''' Filters the Type of Weatherstrip answers in stages: vinyl series rules by fixed names, then
    ''' casement rules, then an optional table lookup, then a sill override. The later stages can
    ''' override the earlier ones because several of them call HideAllAnswers again before showing
    ''' their own picks.
    ''' </summary>
    Private Sub FilterTypeOfWeatherstrip(ByVal SourceWindow As AWindow, ByRef TypeOfWeatherstrip As Question)
        If TypeOfWeatherstrip Is Nothing Then Exit Sub

        Dim IsVinyl, IsClassic, IsCasement, IsFoldingDoor, IsOneWide, IsTwoWide, IsThreeWide, IsFourWide, IsUltra As Boolean
        Dim strSeriesName, strAnswerName, strLookup, strModel, ComponentPart, ControlPoint, VintageQuestion, WhichPiece As String

        IsVinyl = CSSharedFunctions.CC_IsVinyl(SourceWindow)
        IsCasement = CSSharedFunctions.CC_IsCasementProduct(SourceWindow)
        IsFoldingDoor = CSSharedFunctions.CC_IsFoldingDoorOrWindow(SourceWindow)
        IsUltra = CSSharedFunctions.CC_IsUltra(SourceWindow)
        IsClassic = CSSharedFunctions.CC_IsClassic(SourceWindow)
        IsOneWide = CSSharedFunctions.CC_IsOneWide(SourceWindow)
        IsTwoWide = CSSharedFunctions.CC_IsTwoWide(SourceWindow)
        IsThreeWide = CSSharedFunctions.CC_IsThreeWide(SourceWindow)
        IsFourWide = CSSharedFunctions.CC_IsFourWide(SourceWindow)

        strSeriesName = SourceWindow.SeriesName.ToString()
        ComponentPart = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Component Part", True, "")
        WhichPiece = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Which Piece", True, "")
        ' ControlPoint holds the Replacement Component Part answer. The frame and sash tests below
        ' accept either it or ComponentPart, so an answer on either question sends the window down
        ' the same path.
        ControlPoint = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Replacement Component Part", True, "")
        strModel = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Model", True, "")
        ' strLookup stays empty unless a Garden-Aire or folding-door branch gives it a key. Only a
        ' non-empty key turns on the per-answer table filtering further down.
        strLookup = ""
        VintageQuestion = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Vintage", True, "")

        ' Windows that are not weatherstrip component-part orders return here with the question
        ' untouched. This return comes before the ValidateCurrentQuestion call at the end, so such
        ' a question is not validated in this routine.
        If CSSharedFunctions.CC_IsComponentPartsWeatherstrip(SourceWindow) = False Then
            Exit Sub
        End If

        ' First filter for regular vinyl windows
        If IsVinyl Then
            'Filter for Windquest Series Part Type question
            If strSeriesName = "Latitude Series" Then
                ' hide answer for Windquest Series products that are ONLY available on Windquest Series window types
                If TypeOfWeatherstrip.Answers("(#91023) Bulb Wstp .187 T-Slot Windquest") IsNot Nothing Then TypeOfWeatherstrip.Answers("(#91023) Bulb Wstp .187 T-Slot Windquest").Visible = False
                ' For Latitude only these three answers are hidden and every other answer keeps
                ' its current visibility, because no HideAllAnswers runs in this branch.
                If TypeOfWeatherstrip.Answers("(#91022) Wool Pile .187 x .210 Windquest") IsNot Nothing Then TypeOfWeatherstrip.Answers("(#91022) Wool Pile .187 x .210 Windquest").Visible = False
                If TypeOfWeatherstrip.Answers("(#91024) Wool Pile .187 x .310 Windquest") IsNot Nothing Then TypeOfWeatherstrip.Answers("(#91024) Wool Pile .187 x .310 Windquest").Visible = False
            ElseIf strSeriesName = "Windquest Series" Then
                ' For Windquest the list is cleared and exactly these four answers are offered.
                ' Each one is guarded with IsNot Nothing, so a name missing from Answers is
                ' skipped instead of failing.
                TypeOfWeatherstrip.HideAllAnswers()
                If TypeOfWeatherstrip.Answers("(#91023) Bulb Wstp .187 T-Slot Windquest") IsNot Nothing Then TypeOfWeatherstrip.Answers("(#91023) Bulb Wstp .187 T-Slot Windquest").Visible = True
                If TypeOfWeatherstrip.Answers("(#91022) Wool Pile .187 x .210 Windquest") IsNot Nothing Then TypeOfWeatherstrip.Answers("(#91022) Wool Pile .187 x .210 Windquest").Visible = True
                If TypeOfWeatherstrip.Answers("(#91024) Wool Pile .187 x .310 Windquest") IsNot Nothing Then TypeOfWeatherstrip.Answers("(#91024) Wool Pile .187 x .310 Windquest").Visible = True
                If TypeOfWeatherstrip.Answers("(#91002) Wool Pile .187 x .350") IsNot Nothing Then TypeOfWeatherstrip.Answers("(#91002) Wool Pile .187 x .350").Visible = True
            End If
            If CSSharedFunctions.CC_IsLinealWeatherstrip(SourceWindow) Then TypeOfWeatherstrip.Visible = True

        Else
            'Filter for regular classic, ultra, heritage windows.  Ignoring geometric window types since they are aluminum bodied
            If Not IsVinyl Then
                If IsCasement Then
                    ' Casement units start from an empty list and show only what the series, part
                    ' and piece rules pick. A casement whose series is not Heritage, Classic or
                    ' Ultra stays empty here, unless the lookup or sill step below shows answers.
                    TypeOfWeatherstrip.HideAllAnswers()
                    If strSeriesName = "Heritage Series" Or strSeriesName = "Classic Series" Then
                        ' Heritage and Classic frame weatherstrip: Sill shows B5047 and "Head and
                        ' Sides" shows B5048. Any other WhichPiece value shows nothing.
                        If ComponentPart = "Frame Weatherstrip" Or ControlPoint = "Frame Weatherstrip" Then
                            If WhichPiece = "Sill" Then
                                If TypeOfWeatherstrip.Answers("(B5047) Wstp Foam Sill") IsNot Nothing Then TypeOfWeatherstrip.Answers("(B5047) Wstp Foam Sill").Visible = True
                            ElseIf WhichPiece = "Head and Sides" Then
                                If TypeOfWeatherstrip.Answers("(B5048) Wstp Foam Head & Side") IsNot Nothing Then TypeOfWeatherstrip.Answers("(B5048) Wstp Foam Head & Side").Visible = True
                            End If
                        ElseIf ComponentPart = "Sash Weatherstrip" Or ControlPoint = "Sash Weatherstrip" Then
                            If TypeOfWeatherstrip.Answers("(B5809) Wstp Offset Bulb") IsNot Nothing Then TypeOfWeatherstrip.Answers("(B5809) Wstp Offset Bulb").Visible = True
                        End If

                    ElseIf strSeriesName = "Ultra Series" Then
                        'above condition ComponnetPart = "Frame Weatherstrip" is for the head and sill but can also be used for the sides problem is that the question RW1 is not on
                        ' the group for Ultras so I will look for WhichPiece = "Sill" or "Head" for now, which is not ideal but will work.
                        If ComponentPart = "Frame Weatherstrip" Or ControlPoint = "Frame Weatherstrip" Then
                            ' Ultra frame weatherstrip: any piece other than Sill or Head, such as
                            ' a side or an empty answer, gets the frame weatherstrip and holder.
                            ' Sill or Head gets the water dam cap instead.
                            If WhichPiece <> "Sill" And WhichPiece <> "Head" Then
                                If TypeOfWeatherstrip.Answers("(B5172) Frame Wstp") IsNot Nothing Then TypeOfWeatherstrip.Answers("(B5172) Frame Wstp").Visible = True
                                If TypeOfWeatherstrip.Answers("(B5152) Wstp Holder w/Leg") IsNot Nothing Then TypeOfWeatherstrip.Answers("(B5152) Wstp Holder w/Leg").Visible = True
                            Else
                                If WhichPiece = "Sill" Or WhichPiece = "Head" Then
                                    If TypeOfWeatherstrip.Answers("(B5151) Water Dam Cap") IsNot Nothing Then TypeOfWeatherstrip.Answers("(B5151) Water Dam Cap").Visible = True
                                End If
                            End If
                            ' The adapter is added on top of the piece picks whenever the model
                            ' text contains "Push Out" anywhere. This happens for every WhichPiece
                            ' value.
                            If strModel.Contains("Push Out") Then
                                If TypeOfWeatherstrip.Answers("(B5148) Wstp Holder Adapter") IsNot Nothing Then TypeOfWeatherstrip.Answers("(B5148) Wstp Holder Adapter").Visible = True
                            End If
                        ElseIf ComponentPart = "Sash Weatherstrip" Then
                            If TypeOfWeatherstrip.Answers("(B5809) Wstp Offset Bulb") IsNot Nothing Then TypeOfWeatherstrip.Answers("(B5809) Wstp Offset Bulb").Visible = True
                        End If
                    End If
                End If

                ' For these two models, the lookup key is built from product line and width. For
                ' example, an Ultra two-wide gives "WSTP/UGA407-2". Ultra is tested before
                ' Classic, so a window flagged as both uses the U key. If no width flag is set,
                ' strLookup stays empty and no table filtering happens.
                If strModel = "Garden-Aire" Or strModel = "Complementary Forgent - Wood" Then
                    If IsUltra Then
                        If IsOneWide Then
                            strLookup = "WSTP/UGA407-1"
                        ElseIf IsTwoWide Then
                            strLookup = "WSTP/UGA407-2"
                        ElseIf IsThreeWide Then
                            strLookup = "WSTP/UGA407-3"
                        ElseIf IsFourWide Then
                            strLookup = "WSTP/UGA407-4"
                        End If

                    ElseIf IsClassic Then
                        If IsOneWide Then
                            strLookup = "WSTP/CGA407-1"
                        ElseIf IsTwoWide Then
                            strLookup = "WSTP/CGA407-2"
                        ElseIf IsThreeWide Then
                            strLookup = "WSTP/CGA407-3"
                        ElseIf IsFourWide Then
                            strLookup = "WSTP/CGA407-4"
                        End If

                    Else
                        If IsOneWide Then
                            strLookup = "WSTP/WGA407-1"
                        ElseIf IsTwoWide Then
                            strLookup = "WSTP/WGA407-2"
                        ElseIf IsThreeWide Then
                            strLookup = "WSTP/WGA407-3"
                        ElseIf IsFourWide Then
                            strLookup = "WSTP/WGA407-4"
                        End If
                    End If

                    ' The vintage is appended with no separator. For example, "Frame Weatherstrip"
                    ' plus "Pre-#306" becomes "Frame WeatherstripPre-#306". That combined value is
                    ' passed to the table lookup and also matched by the sill rule below. Any
                    ' other vintage leaves ComponentPart unchanged.
                    If VintageQuestion = "#306" Or VintageQuestion = "Pre-#306" Then ComponentPart = ComponentPart & VintageQuestion
                End If

                ' Next, filter for bi-fold doors or windows
                If IsFoldingDoor Then
                    ' For folding units this replaces any Garden-Aire key set above. Head gives
                    ' FD1 and Sill gives FD3. Every other piece value, including an empty one,
                    ' gives FD2.
                    If WhichPiece = "Head" Then
                        strLookup = "FD1"
                    ElseIf WhichPiece <> "Sill" Then
                        strLookup = "FD2"
                    Else
                        strLookup = "FD3"
                    End If
                End If

                If strLookup <> "" Then
                    ' The question is made visible whenever a key exists. Its answers are
                    ' refiltered only when a sub-mull group is found, and that search runs only
                    ' when the window has a ParentCommon.
                    TypeOfWeatherstrip.Visible = True
                    Dim SMG As MullHelpers.SubMullGroup = Nothing
                    If SourceWindow.ParentCommon IsNot Nothing Then
                        SMG = MullHelpers.GetSMGFromWindow(SourceWindow)
                    End If

                    If SMG IsNot Nothing Then
                        Dim FilteredAnswer As Answer
                        ' Clears any answers shown by the casement rules, so the table result
                        ' alone decides the list. Each answer's back-end name is looked up under
                        ' table "292" with the key and ComponentPart.
                        TypeOfWeatherstrip.HideAllAnswers()
                        For Each FilteredAnswer In TypeOfWeatherstrip.Answers
                            strAnswerName = CommonConstants.PK_LookupAttribute(SourceWindow, "292", strLookup, ComponentPart, FilteredAnswer.BackendName)
                            ' For example, a result of "True" or any text containing "::" shows
                            ' the answer. "False" or an empty result leaves it hidden.
                            If strAnswerName = "True" Or strAnswerName.Contains("::") Then        ' returns True if answer should be visible, or a <range>::<default> if filtered to range
                                FilteredAnswer.Visible = True
                            End If
                        Next
                    End If
                End If

                ' this section is for the component Part question of Type of Weatherstrip
                If ComponentPart = "Frame WeatherstripPre-#306" Or ControlPoint = "Frame Weatherstrip" Then
                    If WhichPiece <> "Sill" Then
                        If TypeOfWeatherstrip.Answers("(B5704) Sill T-Bulb Wstp") IsNot Nothing Then TypeOfWeatherstrip.Answers("(B5704) Sill T-Bulb Wstp").Visible = False
                    ElseIf WhichPiece = "Sill" Then
                        TypeOfWeatherstrip.HideAllAnswers()
                        If TypeOfWeatherstrip.Answers("(B5704) Sill T-Bulb Wstp") IsNot Nothing Then TypeOfWeatherstrip.Answers("(B5704) Sill T-Bulb Wstp").Visible = True
                    End If
                End If
            End If
        End If

        If CSSharedFunctions.CC_IsComponentPartsWeatherstrip(SourceWindow) Then TypeOfWeatherstrip.Visible = True

        ' Validation comes after every visibility change, so it sees the final answer list.
        ValidateCurrentQuestion(TypeOfWeatherstrip, Nothing)

    End Sub

#End Region

#Region " FilterComponentPartNumber() "

    ''' <summary>
    ''' Filters Component Part Number for lineal glazing bead, bulk paint and bulk fastener orders.
    ''' Glazing bead uses fixed part numbers chosen by series and exterior color. Bulk items show
    ''' the one part number that table "300" returns for three keys built from the part type.
    ''' </summary>
    Private Sub FilterComponentPartNumber(ByVal SourceWindow As AWindow, ByRef ComponentPartNumber As Question)
        If ComponentPartNumber Is Nothing Then Exit Sub

        Dim strSeriesName, strLookup, strLookup2, strLookup3, strLookup4 As String
        Dim strDO258PartColor As String
        Dim strExteriorColor, strDoPartType, strDoTypeOfScrew, strDoPaintColor As String

        Dim IsLinealGB, IsBulkPaint, IsBulkFastener As Boolean
        Dim p_lng_PartLength As Single

        strSeriesName = SourceWindow.SeriesName.ToString()
        strExteriorColor = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Species-Finish-Color", "Exterior Color", True, "")

        strDoPartType = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Lineal-Bulk Parts", "Type of Part", True, "")
        strDoPaintColor = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Lineal-Bulk Parts", "Paint Color", True, "")
        strDoTypeOfScrew = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Lineal-Bulk Parts", "Type of Screw", True, "")
        strDO258PartColor = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Lineal-Bulk Parts", "Part Color", True, "")

        strLookup = ""
        strLookup2 = ""
        ' strLookup3 starts as "-" and only the weep-cover and mull-clip branches replace it with
        ' the series name.
        strLookup3 = "-"

        IsLinealGB = CSSharedFunctions.CC_IsLinealGlazingBead(SourceWindow)
        IsBulkPaint = CSSharedFunctions.CC_IsBulkPaint(SourceWindow)
        IsBulkFastener = CSSharedFunctions.CC_IsBulkFastenersAdhesives(SourceWindow)

        p_lng_PartLength = 0

        ' Part length is read only for Rebar and stays 0 for every other part type.
        If strDoPartType = "Rebar" Then
            p_lng_PartLength = SourceWindow.QuestionGroups.Item("Lineal-Bulk Parts").Questions.Item("Part Length").CurrentFloatValue
        End If

        ' If none of the three order kinds applies, the question's visibility and answers are left
        ' as they are and it is only validated.
        If IsLinealGB Or IsBulkPaint Or IsBulkFastener Then
            ComponentPartNumber.Visible = True
            ComponentPartNumber.HideAllAnswers()
            If IsLinealGB Then
                If strSeriesName = "Latitude Series" Then
                    ' For Latitude, White shows 6466B3 and any other color, including an empty
                    ' answer, shows 6466B5. For Windquest, four part numbers are shown per color
                    ' group. Other series show nothing.
                    If strExteriorColor = "White" Then
                        If ComponentPartNumber.Answers("6466B3") IsNot Nothing Then ComponentPartNumber.Answers("6466B3").Visible = True
                    Else
                        If ComponentPartNumber.Answers("6466B5") IsNot Nothing Then ComponentPartNumber.Answers("6466B5").Visible = True
                    End If
                ElseIf strSeriesName = "Windquest Series" Then
                    If strExteriorColor = "White" Then
                        If ComponentPartNumber.Answers("40223") IsNot Nothing Then ComponentPartNumber.Answers("40223").Visible = True
                        If ComponentPartNumber.Answers("44133") IsNot Nothing Then ComponentPartNumber.Answers("44133").Visible = True
                        If ComponentPartNumber.Answers("44143") IsNot Nothing Then ComponentPartNumber.Answers("44143").Visible = True
                        If ComponentPartNumber.Answers("40133") IsNot Nothing Then ComponentPartNumber.Answers("40133").Visible = True
                    Else
                        If ComponentPartNumber.Answers("40225") IsNot Nothing Then ComponentPartNumber.Answers("40225").Visible = True
                        If ComponentPartNumber.Answers("44135") IsNot Nothing Then ComponentPartNumber.Answers("44135").Visible = True
                        If ComponentPartNumber.Answers("44145") IsNot Nothing Then ComponentPartNumber.Answers("44145").Visible = True
                        If ComponentPartNumber.Answers("40135") IsNot Nothing Then ComponentPartNumber.Answers("40135").Visible = True
                    End If
                End If
            End If

            strLookup4 = ""

            If strDoPartType = "Glazing Tape" Or strDoPartType = "Dow 995 - Impact" Or strDoPartType = "Extension Jamb Clips" Then
                strLookup = strDoPartType
                strLookup2 = "-"
            ElseIf strDoPartType = "Rebar" Then
                ' The length boundary is inclusive. For example, 72 or 73 selects "Rebar73", while
                ' 73.5 or 80 selects "Rebar96".
                If p_lng_PartLength <= 73 Then
                    strLookup = "Rebar73"
                Else
                    strLookup = "Rebar96"
                End If
                strLookup2 = "-"
            ElseIf strDoPartType = "Weep Covers" And IsBulkFastener Then
                strLookup = "WEEPCOVERS"
                strLookup2 = strDO258PartColor
                strLookup3 = strSeriesName
            ElseIf strDoPartType = "Mull Strap" Or strDoPartType = "Mull Connector" Or strDoPartType = "Offset Mull Connector" Or strDoPartType = "Installation Clip" Then
                strLookup = strDoPartType
                strLookup2 = "-"
                strLookup3 = "-"
            ElseIf strDoPartType <> "Screws" And strDoPartType <> "Shims" And strDoPartType <> "Plugs" And strDoPartType <> "Sash Block" And strDoPartType <> "Mull Clip" Then
                strLookup = strDoPartType
                strLookup2 = strDoPaintColor
            ElseIf strDoPartType = "Plugs" Or strDoPartType = "Weep Covers" Then
                strLookup = strDoTypeOfScrew
                strLookup2 = strDO258PartColor
            ElseIf strDoPartType = "Sash Block" Then
                strLookup = "SASHBLOCK"
                strLookup2 = strDO258PartColor
            ElseIf strDoPartType = "Mull Clip" Then
                strLookup = "MULLCLIP"
                strLookup2 = strDO258PartColor
                strLookup3 = strSeriesName
            Else
                strLookup = "SCREWS"
                strLookup2 = strDoTypeOfScrew
            End If

            ' The table is consulted only for bulk paint or bulk fastener. A glazing-bead-only
            ' order keeps strLookup4 empty, so only its fixed picks remain visible.
            If IsBulkPaint Or IsBulkFastener Then
                If strDoPartType IsNot Nothing Then
                    strLookup4 = CommonConstants.PK_LookupAttribute(SourceWindow, "300", strLookup, strLookup2, strLookup3)
                End If
            End If

            ' The lookup result is used directly as an answer name. If it names no answer, nothing
            ' more is shown, because all answers were hidden at the start of this block.
            If strLookup4 <> "" Then
                If ComponentPartNumber.Answers(strLookup4) IsNot Nothing Then
                    ComponentPartNumber.Answers(strLookup4).Visible = True
                End If
            End If

        End If

        ValidateCurrentQuestion(ComponentPartNumber, Nothing)

    End Sub

#End Region

#Region " FilterPartQuantity() "

    ''' <summary>
    ''' Part Quantity is always hidden, whatever the window holds, and then validated.
    ''' </summary>
    Private Sub FilterPartQuantity(ByVal SourceWindow As AWindow, ByRef PartQuantity As Question)
        If PartQuantity Is Nothing Then Exit Sub

        PartQuantity.Visible = False
        ValidateCurrentQuestion(PartQuantity, Nothing)

    End Sub

#End Region

#Region " FilterBoxPackageQuantity() "

    ''' <summary>
    ''' Sets and locks the per-box quantity for Screws and Shims. Every other part type keeps
    ''' strLookup at "-", skips the lookup and leaves the quantity at its current value.
    ''' </summary>
    Private Sub FilterBoxPackageQuantity(ByVal SourceWindow As AWindow, ByRef BoxPackageQuantity As Question)
        If BoxPackageQuantity Is Nothing Then Exit Sub

        Dim IsBulkFastener As Boolean
        IsBulkFastener = CSSharedFunctions.CC_IsBulkFastenersAdhesives(SourceWindow)

        Dim DoPartType As String
        DoPartType = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Lineal-Bulk Parts", "Type of Part", True, "")

        Dim strLookup, strLookup2, strLookup3 As String
        Dim sng_QtyPerBox As Single

        strLookup = "-"
        strLookup2 = "-"
        strLookup3 = "-"
        sng_QtyPerBox = 0.0

        If DoPartType = "Screws" Or DoPartType = "Shims" Then
            strLookup = DoPartType
        End If

        ' The table "304" result goes through CSng. A result that is not numeric text throws an
        ' InvalidCastException instead of leaving the quantity at 0.
        If strLookup <> "-" Then sng_QtyPerBox = CSng(CommonConstants.PK_LookupAttribute(SourceWindow, "304", strLookup, strLookup2, strLookup3))
        ' A positive quantity is always written to the question. It is shown and locked only when
        ' the order is a bulk fastener, otherwise the question's visibility is left unchanged.
        If sng_QtyPerBox > 0 Then
            BoxPackageQuantity.CurrentFloatValue = sng_QtyPerBox
            If IsBulkFastener = True And sng_QtyPerBox <> 0 Then
                BoxPackageQuantity.CurrentFloatValue = sng_QtyPerBox
                BoxPackageQuantity.Visible = True
                BoxPackageQuantity.Locked = True
                BoxPackageQuantity.CommonLocked = CommonLock.Forced
            End If
        End If
        ValidateCurrentQuestion(BoxPackageQuantity, Nothing)

    End Sub

#End Region

#Region " FilterPaintColor() "

    ''' <summary>
    ''' Filters Paint Color answers by mapping each known paint or sealant part type to a table key.
    ''' For example, "K-Kron2 Touch Up 1/2 oz." maps to "KKRON12" and "Stelmax" maps to "CAULK".
    ''' </summary>
    Private Sub FilterPaintColor(ByVal SourceWindow As AWindow, ByRef PaintColor As Question)
        If PaintColor Is Nothing Then Exit Sub

        Dim strDoPartType, strLookup, strLookup2 As String
        Dim IsBulkPaint As Boolean
        Dim FilteredAnswer As Answer

        strDoPartType = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Lineal-Bulk Parts", "Type of Part", True, "")
        strLookup = ""
        strLookup2 = ""
        IsBulkPaint = CSSharedFunctions.CC_IsBulkPaint(SourceWindow)

        If strDoPartType = "Clad Paint Touch Up 1/2 oz." Then
            strLookup = "CLAD12"
        ElseIf strDoPartType = "Clad Paint Touch Up Spray 6 oz." Then
            strLookup = "CLAD6"
        ElseIf strDoPartType = "K-Kron2 Touch Up 1/2 oz." Then
            strLookup = "KKRON12"
        ElseIf strDoPartType = "K-Kron2 Touch Up Spray 6 oz." Then
            strLookup = "KKRON6"
        ElseIf strDoPartType = "Ultra Touch Up 3 oz." Then
            strLookup = "Ultra3"
        ElseIf strDoPartType = "Novaflex" Then
            strLookup = "SILICONE"
        ElseIf strDoPartType = "Interior Stain - Quart" Then
            strLookup = "STAINQUART"
        ElseIf strDoPartType = "Interior Stain - Gallon" Then
            strLookup = "STAINGALLON"
        ElseIf strDoPartType = "Interior Stain Touch Up 2 oz." Then
            strLookup = "STAIN2"
        ElseIf strDoPartType = "Aluminum Sill Touch Up Spray 11 oz." Then
            strLookup = "ALUMSILL"
        ElseIf strDoPartType = "Stelmax" Then
            strLookup = "CAULK"
        End If

        ' The question is shown for any bulk-paint order and for the two sealant types. Otherwise
        ' its visibility is left as it is.
        If IsBulkPaint Or strDoPartType = "Novaflex" Or strDoPartType = "Stelmax" Then PaintColor.Visible = True

        ' Part types with no key leave the answer list unchanged. Otherwise each answer stays
        ' visible only if table "300" returns exactly "True" for the key and its back-end name.
        ' Unlike the weatherstrip filter, a "::" range result does not count here.
        If strLookup <> "" Then
            PaintColor.HideAllAnswers()
            For Each FilteredAnswer In PaintColor.Answers
                strLookup2 = CommonConstants.PK_LookupAttribute(SourceWindow, "300", strLookup, FilteredAnswer.BackendName, "-")
                If strLookup2 = "True" Then
                    FilteredAnswer.Visible = True
                End If
            Next
        End If

        ValidateCurrentQuestion(PaintColor, Nothing)

    End Sub

#End Region
End Class
