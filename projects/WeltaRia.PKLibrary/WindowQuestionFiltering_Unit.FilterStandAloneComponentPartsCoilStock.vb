' Filters which answers of a chain of component-part questions are visible, by querying rows of
' the Attributes table with GroupID 341 whose Attr1, Attr2 and Attr3 keys are "A::B" pairs. Each
' stage runs after the previous one and reads the current selections of earlier questions from the
' source window, so the cascade goes Series, SubCategory, Width, Size, FinishType, Color, then
' PartNumber. Every stage tries four variants of the Attr1 key: the exact pair, "*All" on either
' side, and "*All::*All". An answer counts as matching when a row's AttrValue is not empty, and
' some stages also skip "0". The shared locals CurrentSeries, CurrentProduct, CurrentWidth and so
' on are reused across the stages, so the order of the stages matters.
Option Strict Off
Option Explicit On

Imports ZALDETIA.Parser
Imports ZALDETIA.Compiler
Imports WeltaRia

Partial Public Class WindowQuestionFiltering_Unit
    Inherits VSAPKLibrary

    ''' <summary>
    ''' Changes only the Visible flags of the given questions and their answers, and returns
    ''' nothing. It does anything only when the source window passes both stand-alone checks below.
    ''' SpecifyPartLength is shown or hidden from the selected Size, and PartNumber gets at most one
    ''' looked-up answer, or the fixed fallback answer.
    ''' </summary>
    Private Sub FilterStandAloneComponentPartsCoilStock(ByVal SourceWindow As AWindow, ByRef Series As Question, ByRef SubCategory As Question, ByRef Width As Question, ByRef Size As Question, ByRef FinishType As Question, ByRef Color As Question, ByRef PartNumber As Question, ByRef SpecifyPartLength As Question)
        Dim blnIsStndAlondComponentPartCS As Boolean
        Dim blnIsStandAloneComponentPartsCoil As Boolean
        Dim blnSpecifyPartLength As Boolean = False
        Dim strSQL As String
        Dim CurrentAttributeRow As DataRow
        Dim CurrentAttributeTable As DataTable
        Dim CurrentSeries As String = "-"
        Dim CurrentSubCategory As String = "-"
        Dim CurrentWidth As String = "-"
        Dim CurrentSize As String = "-"
        Dim CurrentFinishType As String = "-"
        Dim CurrentColor As String = "-"
        Dim CurrentProduct As String

        Dim CurrentPartNumberBackendValue As String
        Dim blnVisibleAnswers As Boolean
        Dim CurrentAttributeRowValue As String
        Dim CurrentWindow As Window
        Dim CurrentPartKeyString As String
        Dim CurrentWidthPlusSizeKeyString As String = "-"
        Dim CurrentFinishTypePlusColor As String = "-"
        Dim blnFoundPartNo As Boolean

        Dim blnfoundSubCat As Boolean = False
        ' PartNumber is left out of these early exits, so it is the only question that may be
        ' Nothing. It is tested separately before the part number lookup.
        If Series Is Nothing = True Then Exit Sub
        If SubCategory Is Nothing = True Then Exit Sub
        If Width Is Nothing = True Then Exit Sub
        If Size Is Nothing = True Then Exit Sub


        If FinishType Is Nothing = True Then Exit Sub
        If Color Is Nothing = True Then Exit Sub
        If SpecifyPartLength Is Nothing = True Then Exit Sub

        ' Both checks must be True for any filtering to happen. If either is False, the method
        ' returns without touching any question's visibility.
        blnIsStndAlondComponentPartCS = CSSharedFunctions.CC_IsStandAloneComponentParts(SourceWindow)
        blnIsStandAloneComponentPartsCoil = CSSharedFunctions.CC_IsStandAloneComponentPartsCoilStock(SourceWindow)

        If blnIsStndAlondComponentPartCS = True And blnIsStandAloneComponentPartsCoil = True Then

            blnfoundSubCat = True
            If blnfoundSubCat = True Then
                If blnIsStandAloneComponentPartsCoil = True Then
                    CurrentWidth = "Sash"
                    CurrentSize = " "

                    ' These four questions are shown unconditionally in this branch. Their answers
                    ' are then filtered individually below, so a question can be visible with none
                    ' of its answers shown.
                    Width.Visible = True
                    Size.Visible = True
                    FinishType.Visible = True
                    Color.Visible = True
                End If

            End If

            ' The Series answers are filtered without reading any current selection from the
            ' window. A series stays listed as long as some subcategory answer pairs with it in a
            ' matching row.
            Series.Visible = True

            ' Series answers start hidden, and each is shown if any of four Attr1 rows has a value,
            ' as the subcategories below are.
            Series.HideAllAnswers()
            Series.Answers.Item("*All").Visible = False
            Dim currentAnswer As Answer

            blnFoundPartNo = False
            CurrentAttributeTable = Nothing
            CurrentAttributeRow = Nothing
            ' Visibility is only ever set to True inside this loop, so once any of the queries for
            ' any subcategory matches, that series answer stays visible. Rows with an empty
            ' AttrValue are ignored. A value of "0" counts as a match in this pass.
            For Each currentAnswer In Series.Answers
                CurrentSeries = currentAnswer.BackendName

                ' Every series answer is checked against every subcategory answer, with four
                ' queries per pair. With 4 series and 5 subcategories that is 80 queries. The
                ' *All::*All query does not depend on either loop value, so it gives the same
                ' result for every pair.
                For Each CurrentSubCategoryAnswer As Answer In SubCategory.Answers
                    CurrentSubCategory = CurrentSubCategoryAnswer.BackendName


                    ' The exact key pairs the loop's series with the loop's subcategory. For
                    ' example, series "S1" with subcategory "C2" gives Attr1 = 'S1::C2'.
                    strSQL = "SELECT AttrValue FROM Attributes WHERE "

                    strSQL = strSQL & "Attr1 = '" & CurrentSeries & "::" & CurrentSubCategory & "'"

                    strSQL = strSQL & " AND GroupID = 341"
                    FillAttributeDataset(strSQL, CurrentAttributeTable)

                    For Each CurrentAttributeRow In CurrentAttributeTable.Rows


                        CurrentAttributeRowValue = CurrentAttributeRow.Item("AttrValue").ToString
                        If CurrentAttributeRowValue <> "" Then

                            currentAnswer.Visible = True


                        End If

                    Next

                    strSQL = "SELECT AttrValue FROM Attributes WHERE "
                    strSQL = strSQL & "Attr1 = '*All::*All'"
                    strSQL = strSQL & " AND GroupID = 341"
                    CurrentAttributeTable = Nothing
                    CurrentAttributeRow = Nothing
                    FillAttributeDataset(strSQL, CurrentAttributeTable)

                    For Each CurrentAttributeRow In CurrentAttributeTable.Rows

                        CurrentAttributeRowValue = CurrentAttributeRow.Item("AttrValue").ToString
                        If CurrentAttributeRowValue <> "" Then

                            currentAnswer.Visible = True


                        End If

                    Next

                    'XXX::*All
                    strSQL = "SELECT AttrValue FROM Attributes WHERE "
                    ' This key matches rows for the loop's series under any subcategory. For
                    ' series "S1" it gives Attr1 = 'S1::*All', which is the same for every
                    ' subcategory in the inner loop.
                    strSQL = strSQL & "Attr1 = '" & CurrentSeries & "::*All'"
                    strSQL = strSQL & " AND GroupID = 341"
                    CurrentAttributeTable = Nothing
                    CurrentAttributeRow = Nothing
                    FillAttributeDataset(strSQL, CurrentAttributeTable)

                    For Each CurrentAttributeRow In CurrentAttributeTable.Rows

                        CurrentAttributeRowValue = CurrentAttributeRow.Item("AttrValue").ToString
                        If CurrentAttributeRowValue <> "" Then

                            currentAnswer.Visible = True


                        End If

                    Next

                    '*ALL::XXX
                    strSQL = "SELECT AttrValue FROM Attributes WHERE "
                    ' This key matches rows for any series under the loop's subcategory, so any
                    ' row of this form with a value shows every series answer.
                    strSQL = strSQL & "Attr1 = '*All::" & CurrentSubCategory & "'"
                    strSQL = strSQL & " AND GroupID = 341"
                    CurrentAttributeTable = Nothing
                    CurrentAttributeRow = Nothing
                    FillAttributeDataset(strSQL, CurrentAttributeTable)

                    For Each CurrentAttributeRow In CurrentAttributeTable.Rows

                        CurrentAttributeRowValue = CurrentAttributeRow.Item("AttrValue").ToString
                        If CurrentAttributeRowValue <> "" Then

                            currentAnswer.Visible = True


                        End If

                    Next

                Next

            Next
            ' The loop also visits the "*All" answer itself and can make it visible when a
            ' *All::*All or *All::SubCategory row has a value, so it is hidden again here.
            Series.Answers.Item("*All").Visible = False





            ' From here on CurrentSeries holds the window's selected series, not a loop value. All
            ' later stages key on this selection.
            CurrentSeries = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Component Parts", "Component Series", True, "")
            If Not SubCategory Is Nothing Then
                SubCategory.Visible = True
                ' The subcategory answers are rebuilt using only the selected series, with the
                ' same four key patterns as above. Unlike Series, no "*All" answer is hidden again
                ' afterwards, so an answer with that backend name follows the same queries as the
                ' rest.
                SubCategory.HideAllAnswers()


                Dim CurrentSubCategoryAnswer As Answer
                For Each CurrentSubCategoryAnswer In SubCategory.Answers

                    CurrentSubCategory = CurrentSubCategoryAnswer.BackendName



                    ' With selected series "S1" and subcategory answer "C2", the exact key is
                    ' Attr1 = 'S1::C2'. Any non-empty AttrValue in the four queries shows that
                    ' subcategory, and "0" counts.
                    strSQL = "SELECT AttrValue FROM Attributes WHERE "
                    strSQL = strSQL & "Attr1 = '" & CurrentSeries & "::" & CurrentSubCategory & "'"
                    strSQL = strSQL & " AND GroupID = 341"
                    FillAttributeDataset(strSQL, CurrentAttributeTable)

                    For Each CurrentAttributeRow In CurrentAttributeTable.Rows                            'Set the answers in the designated Question (with QuestionID = QuestionID) to visible
                        CurrentAttributeRowValue = CurrentAttributeRow.Item("AttrValue").ToString
                        If CurrentAttributeRowValue <> "" Then

                            CurrentSubCategoryAnswer.Visible = True


                        End If

                    Next

                    strSQL = "SELECT AttrValue FROM Attributes WHERE "
                    strSQL = strSQL & "Attr1 = '*All::*All'"
                    strSQL = strSQL & " AND GroupID = 341"
                    CurrentAttributeTable = Nothing
                    CurrentAttributeRow = Nothing
                    FillAttributeDataset(strSQL, CurrentAttributeTable)

                    For Each CurrentAttributeRow In CurrentAttributeTable.Rows

                        CurrentAttributeRowValue = CurrentAttributeRow.Item("AttrValue").ToString
                        If CurrentAttributeRowValue <> "" Then

                            CurrentSubCategoryAnswer.Visible = True


                        End If

                    Next

                    'XXX::*All
                    strSQL = "SELECT AttrValue FROM Attributes WHERE "
                    strSQL = strSQL & "Attr1 = '" & CurrentSeries & "::*All'"
                    strSQL = strSQL & " AND GroupID = 341"
                    CurrentAttributeTable = Nothing
                    CurrentAttributeRow = Nothing
                    FillAttributeDataset(strSQL, CurrentAttributeTable)

                    For Each CurrentAttributeRow In CurrentAttributeTable.Rows

                        CurrentAttributeRowValue = CurrentAttributeRow.Item("AttrValue").ToString
                        If CurrentAttributeRowValue <> "" Then

                            CurrentSubCategoryAnswer.Visible = True


                        End If

                    Next


                    '*ALL::XXX
                    strSQL = "SELECT AttrValue FROM Attributes WHERE "
                    strSQL = strSQL & "Attr1 = '*All::" & CurrentSubCategory & "'"
                    strSQL = strSQL & " AND GroupID = 341"
                    CurrentAttributeTable = Nothing
                    CurrentAttributeRow = Nothing
                    FillAttributeDataset(strSQL, CurrentAttributeTable)

                    For Each CurrentAttributeRow In CurrentAttributeTable.Rows

                        CurrentAttributeRowValue = CurrentAttributeRow.Item("AttrValue").ToString
                        If CurrentAttributeRowValue <> "" Then

                            CurrentSubCategoryAnswer.Visible = True


                        End If

                    Next

                Next

            End If


            ' From this point Attr1 keys pair the selected series with the selected product, not
            ' with the subcategory. The subcategory selection is not used by any later query.
            CurrentProduct = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Component Parts", "Component Product", True, "")


            CurrentColor = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Component Parts", "Color", True, "")

            CurrentFinishType = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Component Parts", "Finish Type", True, "")

            CurrentWidthPlusSizeKeyString = "-"


            CurrentWindow = SourceWindow



            'SELECT ATTRVALUE FROM ATTRIBUTES WHERE ATTR1 = 'XXX::XXX' AND ATTR2 = 'XXX::XXX'
            Dim currentWidthAnswer As Answer
            Dim currentSizeAnswer As Answer

            ' This flag is reset here but only set in the Size pass below. There it records
            ' whether any Size answer was shown.
            blnVisibleAnswers = False
            If Not Width Is Nothing Then

                ' Both answer sets start hidden before the Width × Size pass. A width or size
                ' answer becomes visible only if some combination of the two matches.
                Width.Answers.HideAllAnswers()
                Size.Answers.HideAllAnswers()

                ' Every width is checked against every size with four queries per pair. For
                ' example, 3 widths and 4 sizes give 12 pairs and 48 queries.
                For Each currentWidthAnswer In Width.Answers

                    CurrentWidth = currentWidthAnswer.BackendName

                    For Each currentSizeAnswer In Size.Answers

                        CurrentSize = currentSizeAnswer.BackendName


                        ' Attr2 carries the width and size pair. Width "W1" with size "S1" gives
                        ' Attr2 = 'W1::S1', combined with Attr1 = 'series::product'. The Size
                        ' visibility set in this pass is discarded, because the Size pass below
                        ' hides all Size answers again. Only the Width result lasts.
                        strSQL = "SELECT AttrValue FROM Attributes WHERE "
                        strSQL = strSQL & "Attr1 = '" & CurrentSeries & "::" & CurrentProduct & "'"
                        strSQL = strSQL & " AND Attr2 = '" & CurrentWidth & "::" & CurrentSize & "'"
                        strSQL = strSQL & " AND GroupID = 341"
                        CurrentAttributeTable = Nothing
                        CurrentAttributeRow = Nothing
                        FillAttributeDataset(strSQL, CurrentAttributeTable)

                        For Each CurrentAttributeRow In CurrentAttributeTable.Rows


                            CurrentAttributeRowValue = CurrentAttributeRow.Item("AttrValue").ToString
                            If CurrentAttributeRowValue <> "" Then
                                currentWidthAnswer.Visible = True
                                currentSizeAnswer.Visible = True

                            End If

                        Next

                        ' Only Attr1 gets "*All" variants in these queries. Attr2 is always the
                        ' exact width::size pair, so a row keyed "*All" in Attr2 is never matched
                        ' here.
                        strSQL = "SELECT AttrValue FROM Attributes WHERE "
                        strSQL = strSQL & "Attr1 = '*All::" & CurrentProduct & "'"
                        strSQL = strSQL & " AND Attr2 = '" & CurrentWidth & "::" & CurrentSize & "'"
                        strSQL = strSQL & " AND GroupID = 341"
                        CurrentAttributeTable = Nothing
                        CurrentAttributeRow = Nothing
                        FillAttributeDataset(strSQL, CurrentAttributeTable)

                        For Each CurrentAttributeRow In CurrentAttributeTable.Rows

                            CurrentAttributeRowValue = CurrentAttributeRow.Item("AttrValue").ToString
                            If CurrentAttributeRowValue <> "" Then
                                currentWidthAnswer.Visible = True
                                currentSizeAnswer.Visible = True

                            End If

                        Next

                        strSQL = "SELECT AttrValue FROM Attributes WHERE "
                        strSQL = strSQL & "Attr1 = '" & CurrentSeries & "::*All'"
                        strSQL = strSQL & " AND Attr2 = '" & CurrentWidth & "::" & CurrentSize & "'"
                        strSQL = strSQL & " AND GroupID = 341"
                        CurrentAttributeTable = Nothing
                        CurrentAttributeRow = Nothing
                        FillAttributeDataset(strSQL, CurrentAttributeTable)

                        For Each CurrentAttributeRow In CurrentAttributeTable.Rows

                            CurrentAttributeRowValue = CurrentAttributeRow.Item("AttrValue").ToString
                            If CurrentAttributeRowValue <> "" Then
                                currentWidthAnswer.Visible = True
                                currentSizeAnswer.Visible = True

                            End If

                        Next

                        strSQL = "SELECT AttrValue FROM Attributes WHERE "
                        strSQL = strSQL & "Attr1 = '*All::*All'"
                        strSQL = strSQL & " AND Attr2 = '" & CurrentWidth & "::" & CurrentSize & "'"
                        strSQL = strSQL & " AND GroupID = 341"
                        CurrentAttributeTable = Nothing
                        CurrentAttributeRow = Nothing
                        FillAttributeDataset(strSQL, CurrentAttributeTable)

                        For Each CurrentAttributeRow In CurrentAttributeTable.Rows

                            CurrentAttributeRowValue = CurrentAttributeRow.Item("AttrValue").ToString
                            If CurrentAttributeRowValue <> "" Then
                                currentWidthAnswer.Visible = True
                                currentSizeAnswer.Visible = True

                            End If

                        Next

                    Next
                Next


            End If

            ' The Size pass uses only the selected width. So Size answers reflect that width, not
            ' every width, as the previous pass did.
            CurrentWidth = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Component Parts", "Width", True, "")

            If Not Size Is Nothing Then

                ' This hide is needed even after the hide above, because the Width × Size pass may
                ' have shown Size answers for widths that are not selected.
                Size.Answers.HideAllAnswers()
                Dim CurrentSizeOnlyAnswer As Answer
                For Each CurrentSizeOnlyAnswer In Size.Answers

                    CurrentSize = CurrentSizeOnlyAnswer.BackendName

                    strSQL = "SELECT AttrValue FROM Attributes WHERE "
                    strSQL = strSQL & "Attr1 = '" & CurrentSeries & "::" & CurrentProduct & "'"
                    strSQL = strSQL & " AND Attr2 = '" & CurrentWidth & "::" & CurrentSize & "'"
                    strSQL = strSQL & " AND GroupID = 341"
                    CurrentAttributeTable = Nothing
                    CurrentAttributeRow = Nothing
                    FillAttributeDataset(strSQL, CurrentAttributeTable)

                    For Each CurrentAttributeRow In CurrentAttributeTable.Rows

                        CurrentAttributeRowValue = CurrentAttributeRow.Item("AttrValue").ToString
                        ' Here, unlike the other passes, a value of "0" does not count as a match.
                        ' Only rows with a value other than empty or "0" show the size and set
                        ' blnVisibleAnswers.
                        If CurrentAttributeRowValue <> "" And CurrentAttributeRowValue <> "0" Then
                            blnVisibleAnswers = True
                            CurrentSizeOnlyAnswer.Visible = True

                        End If

                    Next

                    strSQL = "SELECT AttrValue FROM Attributes WHERE "
                    strSQL = strSQL & "Attr1 = '*All::" & CurrentProduct & "'"
                    strSQL = strSQL & " AND Attr2 = '" & CurrentWidth & "::" & CurrentSize & "'"
                    strSQL = strSQL & " AND GroupID = 341"
                    CurrentAttributeTable = Nothing
                    CurrentAttributeRow = Nothing
                    FillAttributeDataset(strSQL, CurrentAttributeTable)

                    For Each CurrentAttributeRow In CurrentAttributeTable.Rows

                        CurrentAttributeRowValue = CurrentAttributeRow.Item("AttrValue").ToString
                        ' This query alone in the Size pass still accepts "0" as a match, because
                        ' its check tests only for an empty value.
                        If CurrentAttributeRowValue <> "" Then
                            blnVisibleAnswers = True
                            CurrentSizeOnlyAnswer.Visible = True

                        End If

                    Next

                    strSQL = "SELECT AttrValue FROM Attributes WHERE "
                    strSQL = strSQL & "Attr1 = '" & CurrentSeries & "::*All'"
                    strSQL = strSQL & " AND Attr2 = '" & CurrentWidth & "::" & CurrentSize & "'"
                    strSQL = strSQL & " AND GroupID = 341"
                    CurrentAttributeTable = Nothing
                    CurrentAttributeRow = Nothing
                    FillAttributeDataset(strSQL, CurrentAttributeTable)

                    For Each CurrentAttributeRow In CurrentAttributeTable.Rows

                        CurrentAttributeRowValue = CurrentAttributeRow.Item("AttrValue").ToString
                        If CurrentAttributeRowValue <> "" And CurrentAttributeRowValue <> "0" Then
                            blnVisibleAnswers = True
                            CurrentSizeOnlyAnswer.Visible = True

                        End If

                    Next

                    strSQL = "SELECT AttrValue FROM Attributes WHERE "
                    strSQL = strSQL & "Attr1 = '*All::*All'"
                    strSQL = strSQL & " AND Attr2 = '" & CurrentWidth & "::" & CurrentSize & "'"
                    strSQL = strSQL & " AND GroupID = 341"
                    CurrentAttributeTable = Nothing
                    CurrentAttributeRow = Nothing
                    FillAttributeDataset(strSQL, CurrentAttributeTable)

                    For Each CurrentAttributeRow In CurrentAttributeTable.Rows

                        CurrentAttributeRowValue = CurrentAttributeRow.Item("AttrValue").ToString
                        If CurrentAttributeRowValue <> "" And CurrentAttributeRowValue <> "0" Then
                            blnVisibleAnswers = True
                            CurrentSizeOnlyAnswer.Visible = True

                        End If

                    Next

                Next
                ' If any size answer was shown, the answer with backend name "0" is hidden. If "0"
                ' was the only answer shown, this leaves no Size answer visible.
                If blnVisibleAnswers = True Then
                    Size.Answers.Item("0").Visible = False

                End If
            End If


            ' The selected size decides SpecifyPartLength. The test is a case-sensitive substring
            ' match, so "Specify Length" shows the question while "specify length" does not.
            CurrentSize = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Component Parts", "Size", True, "")

            If CurrentSize.Contains("Specify") = True Then

                blnSpecifyPartLength = True
            End If


            ' SpecifyPartLength is set explicitly either way, so it is hidden again when the
            ' selected size changes to one without "Specify".
            If Not SpecifyPartLength Is Nothing Then
                If blnSpecifyPartLength = True Then
                    SpecifyPartLength.Visible = True
                Else
                    SpecifyPartLength.Visible = False
                End If
            End If

            ' A finish type is shown if any color paired with it has a matching row for the
            ' selected series, product, width and size. This pass changes only FinishType answers,
            ' and Color answers are filtered separately below.
            If Not FinishType Is Nothing Then
                Dim CurrentFinishTypeAnswer As Answer
                Dim CurrentColorAnswer As Answer
                FinishType.Answers.HideAllAnswers()
                For Each CurrentFinishTypeAnswer In FinishType.Answers

                    CurrentFinishType = CurrentFinishTypeAnswer.BackendName

                    For Each CurrentColorAnswer In Color.Answers

                        CurrentColor = CurrentColorAnswer.BackendName

                        ' The Attr3 key puts the finish type first. Finish "F1" with color "K1"
                        ' gives Attr3 = 'F1::K1', together with Attr1 = 'series::product' and
                        ' Attr2 = 'selected width::selected size'. Any non-empty value, including
                        ' "0", shows the finish.
                        strSQL = "SELECT AttrValue FROM Attributes WHERE "
                        strSQL = strSQL & "Attr1 = '" & CurrentSeries & "::" & CurrentProduct & "'"
                        strSQL = strSQL & " AND Attr2 = '" & CurrentWidth & "::" & CurrentSize & "'"
                        strSQL = strSQL & " AND Attr3 = '" & CurrentFinishType & "::" & CurrentColor & "'"
                        strSQL = strSQL & " AND GroupID = 341"
                        CurrentAttributeTable = Nothing
                        CurrentAttributeRow = Nothing
                        FillAttributeDataset(strSQL, CurrentAttributeTable)

                        For Each CurrentAttributeRow In CurrentAttributeTable.Rows


                            CurrentAttributeRowValue = CurrentAttributeRow.Item("AttrValue").ToString
                            If CurrentAttributeRowValue <> "" Then
                                CurrentFinishTypeAnswer.Visible = True


                            End If

                        Next

                        strSQL = "SELECT AttrValue FROM Attributes WHERE "
                        strSQL = strSQL & "Attr1 = '*All::" & CurrentProduct & "'"
                        strSQL = strSQL & " AND Attr2 = '" & CurrentWidth & "::" & CurrentSize & "'"
                        strSQL = strSQL & " AND Attr3 = '" & CurrentFinishType & "::" & CurrentColor & "'"
                        strSQL = strSQL & " AND GroupID = 341"
                        CurrentAttributeTable = Nothing
                        CurrentAttributeRow = Nothing
                        FillAttributeDataset(strSQL, CurrentAttributeTable)

                        For Each CurrentAttributeRow In CurrentAttributeTable.Rows


                            CurrentAttributeRowValue = CurrentAttributeRow.Item("AttrValue").ToString
                            If CurrentAttributeRowValue <> "" Then
                                CurrentFinishTypeAnswer.Visible = True

                            End If

                        Next

                        strSQL = "SELECT AttrValue FROM Attributes WHERE "
                        strSQL = strSQL & "Attr1 = '" & CurrentSeries & "::*All'"
                        strSQL = strSQL & " AND Attr2 = '" & CurrentWidth & "::" & CurrentSize & "'"
                        strSQL = strSQL & " AND Attr3 = '" & CurrentFinishType & "::" & CurrentColor & "'"
                        strSQL = strSQL & " AND GroupID = 341"
                        CurrentAttributeTable = Nothing
                        CurrentAttributeRow = Nothing
                        FillAttributeDataset(strSQL, CurrentAttributeTable)

                        For Each CurrentAttributeRow In CurrentAttributeTable.Rows


                            CurrentAttributeRowValue = CurrentAttributeRow.Item("AttrValue").ToString
                            If CurrentAttributeRowValue <> "" Then
                                CurrentFinishTypeAnswer.Visible = True


                            End If

                        Next

                        strSQL = "SELECT AttrValue FROM Attributes WHERE "
                        strSQL = strSQL & "Attr1 = '*All::*All'"
                        strSQL = strSQL & " AND Attr2 = '" & CurrentWidth & "::" & CurrentSize & "'"
                        strSQL = strSQL & " AND Attr3 = '" & CurrentFinishType & "::" & CurrentColor & "'"
                        strSQL = strSQL & " AND GroupID = 341"
                        CurrentAttributeTable = Nothing
                        CurrentAttributeRow = Nothing
                        FillAttributeDataset(strSQL, CurrentAttributeTable)

                        For Each CurrentAttributeRow In CurrentAttributeTable.Rows


                            CurrentAttributeRowValue = CurrentAttributeRow.Item("AttrValue").ToString
                            If CurrentAttributeRowValue <> "" Then
                                CurrentFinishTypeAnswer.Visible = True


                            End If

                        Next

                    Next

                Next
            End If

            ' The Color pass uses the selected finish, so colors are matched only against that one
            ' finish type, not every finish answer.
            CurrentFinishType = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Component Parts", "Finish Type", True, "")

            If Not Color Is Nothing Then
                Dim CurrentColorAnswer As Answer
                ' All colors are hidden first. When no finish type is selected (an empty backend
                ' value), the loop is skipped and every Color answer stays hidden, while the Color
                ' question itself stays visible from earlier.
                Color.Answers.HideAllAnswers()
                If CurrentFinishType <> "" Then
                    For Each CurrentColorAnswer In Color.Answers

                        CurrentColor = CurrentColorAnswer.BackendName

                        strSQL = "SELECT AttrValue FROM Attributes WHERE "
                        strSQL = strSQL & "Attr1 = '" & CurrentSeries & "::" & CurrentProduct & "'"
                        strSQL = strSQL & " AND Attr2 = '" & CurrentWidth & "::" & CurrentSize & "'"
                        strSQL = strSQL & " AND Attr3 = '" & CurrentFinishType & "::" & CurrentColor & "'"
                        strSQL = strSQL & " AND GroupID = 341"
                        CurrentAttributeTable = Nothing
                        CurrentAttributeRow = Nothing
                        FillAttributeDataset(strSQL, CurrentAttributeTable)

                        For Each CurrentAttributeRow In CurrentAttributeTable.Rows


                            CurrentAttributeRowValue = CurrentAttributeRow.Item("AttrValue").ToString
                            If CurrentAttributeRowValue <> "" And CurrentAttributeRowValue <> "0" Then
                                'Only make true if attribute IS NOT "", AND IS NOT 0, as 0 is debug value in database that hijacks control
                                CurrentColorAnswer.Visible = True

                            End If

                        Next

                        ' Only the exact-key query above excludes "0". This one and the two
                        ' wildcard queries below count any non-empty value, "0" included.
                        strSQL = "SELECT AttrValue FROM Attributes WHERE "
                        strSQL = strSQL & "Attr1 = '*All::" & CurrentProduct & "'"
                        strSQL = strSQL & " AND Attr2 = '" & CurrentWidth & "::" & CurrentSize & "'"
                        strSQL = strSQL & " AND Attr3 = '" & CurrentFinishType & "::" & CurrentColor & "'"
                        strSQL = strSQL & " AND GroupID = 341"
                        CurrentAttributeTable = Nothing
                        CurrentAttributeRow = Nothing
                        FillAttributeDataset(strSQL, CurrentAttributeTable)

                        For Each CurrentAttributeRow In CurrentAttributeTable.Rows


                            CurrentAttributeRowValue = CurrentAttributeRow.Item("AttrValue").ToString
                            If CurrentAttributeRowValue <> "" Then
                                CurrentColorAnswer.Visible = True

                            End If

                        Next

                        strSQL = "SELECT AttrValue FROM Attributes WHERE "
                        strSQL = strSQL & "Attr1 = '" & CurrentSeries & "::*All'"
                        strSQL = strSQL & " AND Attr2 = '" & CurrentWidth & "::" & CurrentSize & "'"
                        strSQL = strSQL & " AND Attr3 = '" & CurrentFinishType & "::" & CurrentColor & "'"
                        strSQL = strSQL & " AND GroupID = 341"
                        CurrentAttributeTable = Nothing
                        CurrentAttributeRow = Nothing
                        FillAttributeDataset(strSQL, CurrentAttributeTable)

                        For Each CurrentAttributeRow In CurrentAttributeTable.Rows


                            CurrentAttributeRowValue = CurrentAttributeRow.Item("AttrValue").ToString
                            If CurrentAttributeRowValue <> "" Then
                                CurrentColorAnswer.Visible = True


                            End If

                        Next

                        strSQL = "SELECT AttrValue FROM Attributes WHERE "
                        strSQL = strSQL & "Attr1 = '*All::*All'"
                        strSQL = strSQL & " AND Attr2 = '" & CurrentWidth & "::" & CurrentSize & "'"
                        strSQL = strSQL & " AND Attr3 = '" & CurrentFinishType & "::" & CurrentColor & "'"
                        strSQL = strSQL & " AND GroupID = 341"
                        CurrentAttributeTable = Nothing
                        CurrentAttributeRow = Nothing
                        FillAttributeDataset(strSQL, CurrentAttributeTable)

                        For Each CurrentAttributeRow In CurrentAttributeTable.Rows


                            CurrentAttributeRowValue = CurrentAttributeRow.Item("AttrValue").ToString
                            If CurrentAttributeRowValue <> "" Then
                                CurrentColorAnswer.Visible = True


                            End If

                        Next

                    Next


                End If
            End If


            If Not PartNumber Is Nothing Then

                ' The selections are read again, since the loops above overwrote these locals with
                ' answer names. CurrentSeries and CurrentProduct still hold the selections read
                ' earlier.
                CurrentWidth = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Component Parts", "Width", True, "")

                CurrentFinishType = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Component Parts", "Finish Type", True, "")


                CurrentColor = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Component Parts", "Color", True, "")


                CurrentSize = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Component Parts", "Size", True, "")


                CurrentPartNumberBackendValue = ""

                ' All part number answers start hidden. At most one looked-up answer and the
                ' fallback answer are shown again below.
                PartNumber.Answers.HideAllAnswers()

                'Try to find in 341 combination of series::type AND Width::Size AND Color::Finish questions
                CurrentPartKeyString = CurrentSeries & "::" & CurrentProduct
                ' The Attr3 key is built as finish type then color, matching the order used in the
                ' filtering queries above.
                CurrentWidthPlusSizeKeyString = CurrentWidth & "::" & CurrentSize
                CurrentFinishTypePlusColor = CurrentFinishType & "::" & CurrentColor
                ' The lookup uses the same three keys as the filter queries. An empty result is
                ' treated as no match, and the next Attr1 variant is tried.
                CurrentPartNumberBackendValue = CommonConstants.PK_LookupAttribute(CurrentWindow, "341", CurrentPartKeyString, CurrentWidthPlusSizeKeyString, CurrentFinishTypePlusColor)

                If CurrentPartNumberBackendValue <> "" Then
                    blnFoundPartNo = True
                End If


                ' The fallbacks run in a fixed order, and the first non-empty result wins: exact
                ' series::product, then "*All::*All", then "*All::product", then "series::*All".
                ' For example, if both an exact row and a "*All::*All" row exist, the exact row's
                ' value is used.
                If CurrentPartNumberBackendValue = "" Then
                    'Try to find in 341 combination of *ALL::*ALL AND Width::Size AND Color::Finish questions
                    CurrentPartKeyString = "*All::*All"
                    CurrentPartNumberBackendValue = CommonConstants.PK_LookupAttribute(CurrentWindow, "341", CurrentPartKeyString, CurrentWidthPlusSizeKeyString, CurrentFinishTypePlusColor)
                    If CurrentPartNumberBackendValue <> "" Then
                        blnFoundPartNo = True
                    End If
                End If

                If CurrentPartNumberBackendValue = "" Then
                    'Try to find in 341 combination of *ALL::Type AND Width::Size AND Color::Finish questions

                    CurrentPartKeyString = "*All::" & CurrentProduct

                    CurrentPartNumberBackendValue = CommonConstants.PK_LookupAttribute(CurrentWindow, "341", CurrentPartKeyString, CurrentWidthPlusSizeKeyString, CurrentFinishTypePlusColor)

                    If CurrentPartNumberBackendValue <> "" Then
                        blnFoundPartNo = True
                    End If
                End If

                If CurrentPartNumberBackendValue = "" Then
                    'Try to find in 341 combination of  SERIES::*ALL AND Width::Size AND Color::Finish questions

                    CurrentPartKeyString = CurrentSeries & "::*All"


                    CurrentPartNumberBackendValue = CommonConstants.PK_LookupAttribute(CurrentWindow, "341", CurrentPartKeyString, CurrentWidthPlusSizeKeyString, CurrentFinishTypePlusColor)

                    If CurrentPartNumberBackendValue <> "" Then
                        blnFoundPartNo = True
                    End If
                End If

                ' A value holding "::" is cut down to the part before the first separator. For
                ' example, "P100::X" becomes "P100", while "P100" with no separator is left
                ' unchanged.
                Dim strAttrVals() As String = Split(CurrentPartNumberBackendValue, "::")


                If UBound(strAttrVals) > 0 Then
                    'set currentpartnumberbackendvalue to the part number in db
                    CurrentPartNumberBackendValue = strAttrVals(0)
                End If

                ' The code expects Item to return Nothing when no answer has this backend name. In
                ' that case no looked-up answer is shown, and the question can be visible with
                ' only the fallback answer, or with none.
                If Not PartNumber.Answers.Item(CurrentPartNumberBackendValue) Is Nothing Then
                    PartNumber.Answers.Item(CurrentPartNumberBackendValue).Visible = True
                End If

                ' The question is shown in both branches. Only a failed lookup adds the fixed
                ' fallback answer, so a found part number never shows the fallback alongside it.
                If blnFoundPartNo = False Then
                    PartNumber.Answers.Item("Part Not in Sharepoint - Contact Customer Service").Visible = True
                    PartNumber.Visible = True
                Else
                    PartNumber.Visible = True
                End If


            End If


            'Validate that value in DB for Phantom questions still displays correctly with updated filtering logic
            ValidateCurrentQuestion(Series, Nothing)
            ' These calls come after every stage has set visibility, so each question is checked
            ' against its final set of visible answers.
            ValidateCurrentQuestion(SubCategory, Nothing)
            ValidateCurrentQuestion(Width, Nothing)
            ValidateCurrentQuestion(Size, Nothing)
            ValidateCurrentQuestion(FinishType, Nothing)
            ValidateCurrentQuestion(Color, Nothing)
            ValidateCurrentQuestion(PartNumber, Nothing)
        End If

    End Sub

End Class
