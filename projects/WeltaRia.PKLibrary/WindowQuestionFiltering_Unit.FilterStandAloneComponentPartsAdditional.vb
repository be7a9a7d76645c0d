' Decides which of five "additional item" questions a stand-alone component parts window shows,
' using attribute rows that match the window's current component answers. The window's back-end
' values are combined into three keys, Attr1, Attr2 and Attr3. These keys are looked up in the
' Attributes table under a group ID: first an exact match on series and product, then three
' wildcard forms that use *All in place of series, product or both. One AttrValue string is then
' split on "::" into triples of item ID, part number and quantity answer. Each item found is made
' visible, and when the user has already answered Yes its part number and quantity lists are cut
' down to the single matching answer. Every question passed in is then validated.
Imports WeltaRia.CommonLibrary
Imports WeltaRia.Interface
Imports System.Data.OleDb
Imports System.Data.Odbc
Imports System.Data.SqlClient
Imports System.Collections.Generic

Partial Public Class WindowQuestionFiltering_Unit
    Inherits VSAPKLibrary



    ''' <summary>
    ''' The question arguments are passed ByRef, but only their visibility and visible answers are
    ''' changed here; none of them is reassigned.
    ''' </summary>
    Private Sub FilterStandAloneComponentPartsAdditional(ByVal SourceWindow As AWindow, ByRef Screws As Question, ByRef AdditionalItem1 As Question, ByRef AdditionalItem1PartNumber As Question, ByRef AdditionalItem1Quantity As Question, ByRef AdditionalItem2 As Question, ByRef AdditionalItem2PartNumber As Question, ByRef AdditionalItem2Quantity As Question, ByRef AdditionalItem3 As Question, ByRef AdditionalItem3PartNumber As Question, ByRef AdditionalItem3Quantity As Question, ByRef AdditionalItem4 As Question, ByRef AdditionalItem4PartNumber As Question, ByRef AdditionalItem4Quantity As Question, ByRef AdditionalItem5 As Question, ByRef AdditionalItem5PartNumber As Question, ByRef AdditionalItem5Quantity As Question)

        'filter the list of questions based on the frozen attributes from Stand Alone Component Parts Window
        'whether the user selected Component Series and Clips for stand alone windows.

        If Screws Is Nothing Then Exit Sub
        ' Returns with nothing changed when Screws, any item question, any item part number
        ' question or item 1's quantity question is Nothing.
        If AdditionalItem1 Is Nothing Then Exit Sub
        If AdditionalItem1PartNumber Is Nothing Then Exit Sub
        If AdditionalItem1Quantity Is Nothing Then Exit Sub
        If AdditionalItem2 Is Nothing Then Exit Sub
        If AdditionalItem2PartNumber Is Nothing Then Exit Sub
        If AdditionalItem3 Is Nothing Then Exit Sub
        If AdditionalItem3PartNumber Is Nothing Then Exit Sub
        If AdditionalItem4 Is Nothing Then Exit Sub
        If AdditionalItem4PartNumber Is Nothing Then Exit Sub
        If AdditionalItem5 Is Nothing Then Exit Sub
        If AdditionalItem5PartNumber Is Nothing Then Exit Sub

        'declare variables
        Dim sTable As String
        Dim sAttributeName As String
        Dim sAttributeQuestion As String
        Dim sAttributeGroupID As String
        Dim sComponentSeries As String
        Dim sClipType As String
        Dim sClipSize As String
        Dim sUnitOfMeasure As String
        Dim sBoxQuantity As String
        Dim sUnitOperation As String
        Dim sComponentProduct As String
        Dim sHingeColor As String
        Dim sPanelThickness As String
        Dim sHingeType As String
        Dim sPanelHinging As String
        Dim sPartAttachedTo As String

        Dim bIsStandAloneComponentPartsClips As Boolean
        Dim bIsStandAloneComponentPartsHinges As Boolean
        Dim sAttributeValue As String
        Dim bAdditionalItem1 As Boolean
        Dim bAdditionalItem2 As Boolean
        Dim bAdditionalItem3 As Boolean
        Dim bAdditionalItem4 As Boolean
        Dim bAdditionalItem5 As Boolean

        'intialize variables
        sTable = "336"
        ' Each flag decides whether its item question is shown. Item 1 can be set by an
        ' exact-match row mentioning Screws, and every item can be set by an ID parsed from the
        ' chosen attribute value.
        bAdditionalItem1 = False
        bAdditionalItem2 = False
        bAdditionalItem3 = False
        bAdditionalItem4 = False
        bAdditionalItem5 = False

        ' Both window-type checks run before the early exit below, so a window that is only a
        ' hinges window leaves without running any query.
        bIsStandAloneComponentPartsClips = CSSharedFunctions.CC_IsStandAloneComponentPartsClips(SourceWindow)
        bIsStandAloneComponentPartsHinges = CSSharedFunctions.CC_IsStandAloneComponentPartsHinges(SourceWindow)

        ' Each answer is read from the "Component Parts" section of the source window, with an
        ' empty string passed as the last argument. The values are later joined with "::" to form
        ' the lookup keys.
        sClipType = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Component Parts", "Clip Type", True, "")
        sComponentSeries = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Component Parts", "Component Series", True, "")
        sComponentProduct = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Component Parts", "Component Product", True, "")
        sPartAttachedTo = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Component Parts", "This Part is Attached To or Associated With", True, "")
        sClipSize = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Component Parts", "Size", True, "")
        sUnitOfMeasure = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Component Parts", "Unit of Measure", True, "")
        sBoxQuantity = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Component Parts", "Box Quantity", True, "")
        sUnitOperation = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Component Parts", "Unit Operation", True, "")
        sHingeColor = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Component Parts", "Hinge Color", True, "")
        sPanelThickness = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Component Parts", "Panel Thickness", True, "")
        sHingeType = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Component Parts", "Hinge Type", True, "")
        sPanelHinging = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Component Parts", "Panel Hinging", True, "")

        sAttributeValue = ""

        'exit if this is not a stand alone component parts clips window
        If Not bIsStandAloneComponentPartsClips Then
            ' Because of this exit, the hinges block further down runs only when a window passes
            ' both the clips and the hinges checks. In that case its table and keys replace the
            ' clip ones.
            Exit Sub
        End If

        sAttributeName = ""
        sAttributeQuestion = ""
        sAttributeGroupID = ""

        'determine which window is it and set the table name
        If bIsStandAloneComponentPartsClips Then
            ' An empty box quantity is stored as "0", so Attr3 still has two parts. For example,
            ' unit "Box" with no box quantity gives Attr3 "Box::0".
            If (sBoxQuantity = "") Then
                sBoxQuantity = "0"
            End If

            ' The group ID picks which set of attribute rows is searched. It starts as "336" but
            ' is always replaced here before any query runs, because the method only gets this far
            ' for clips windows.
            sTable = "339"

            sAttributeName = sComponentSeries & "::" & sComponentProduct & "::" & sPartAttachedTo
            sAttributeQuestion = sClipType & "::" & sClipSize
            ' Example: clip type "A" and size "2" give Attr2 "A::2", and unit "Each" with quantity
            ' "50" gives Attr3 "Each::50".
            sAttributeGroupID = sUnitOfMeasure & "::" & sBoxQuantity
        End If

        If bIsStandAloneComponentPartsHinges Then
            ' For hinges the Attr2 key has four parts and Attr3 is the hinge colour alone, so
            ' these rows are kept apart from the clip rows by the 343 group ID.
            sTable = "343"

            sAttributeName = sComponentSeries & "::" & sComponentProduct & "::" & sPartAttachedTo

            sAttributeQuestion = sUnitOperation & "::" & sPanelThickness & "::" & sHingeType & "::" & sPanelHinging

            sAttributeGroupID = sHingeColor
        End If

        'filter questions - Specific
        Dim sSQL As String
        Dim objAttributeDataSet As DataTable = Nothing
        Dim objAttributeDataRow As DataRow = Nothing
        sSQL = ""
        ' All four queries share the same Attr2, Attr3 and GroupID conditions and differ only in
        ' Attr1. Single quotes in each value are doubled so that the value stays inside its SQL
        ' string literal.
        sSQL = sSQL & "SELECT AttrValue FROM Attributes WHERE "
        ' Attr1 is rebuilt from the escaped parts rather than from sAttributeName, so each part is
        ' quoted on its own. Its third part is always the attached-to value.
        sSQL = sSQL & "Attr1 = '" & Replace(sComponentSeries, "'", "''") & "::" & Replace(sComponentProduct, "'", "''") & "::" & Replace(sPartAttachedTo, "'", "''") & "'"
        sSQL = sSQL & " AND Attr2 = '" & Replace(sAttributeQuestion, "'", "''") & "'"
        sSQL = sSQL & " AND Attr3 = '" & Replace(sAttributeGroupID, "'", "''") & "'"
        sSQL = sSQL & " AND GroupID = '" & sTable & "'"

        FillAttributeDataset(sSQL, objAttributeDataSet)

        ' The same table variable is passed to every query, and its rows are read straight after
        ' each fill. Any exact-match row whose value contains "Screws" turns on item 1, whatever
        ' else the value holds.
        For Each objAttributeDataRow In objAttributeDataSet.Rows

            sAttributeValue = objAttributeDataRow("AttrValue").ToString

            If sAttributeValue.Contains("Screws") Then
                bAdditionalItem1 = True
            End If
        Next

        ' Keeps the last value read from the exact-match query. The wildcard loops below overwrite
        ' sAttributeValue, so without this copy the exact match would be lost.
        Dim sSpecificAttributeValue As String = sAttributeValue

        sAttributeName = "*All::*All"

        'filter questions
        sSQL = "SELECT AttrValue FROM Attributes WHERE "
        ' The first wildcard form matches rows written for any series and any product that share
        ' the same attached-to value.
        sSQL = sSQL & "Attr1 = '*All::*All" & "::" & Replace(sPartAttachedTo, "'", "''") & "'"
        sSQL = sSQL & " AND Attr2 = '" & Replace(sAttributeQuestion, "'", "''") & "'"
        sSQL = sSQL & " AND Attr3 = '" & Replace(sAttributeGroupID, "'", "''") & "'"
        sSQL = sSQL & " AND GroupID = '" & sTable & "'"

        FillAttributeDataset(sSQL, objAttributeDataSet)

        For Each objAttributeDataRow In objAttributeDataSet.Rows

            sAttributeValue = objAttributeDataRow("AttrValue").ToString


            ' These rows only overwrite sAttributeValue. The Screws test here sets no flag, so
            ' rows from this query never turn on item 1 by themselves.
            If sAttributeValue.Contains("Screws") Then
            End If
        Next


        'filter questions
        sSQL = "SELECT AttrValue FROM Attributes WHERE "
        ' The second wildcard form keeps the series but matches any product.
        sSQL = sSQL & "Attr1 = '" & Replace(sComponentSeries, "'", "''") & "::*All::" & Replace(sPartAttachedTo, "'", "''") & "'"
        sSQL = sSQL & " AND Attr2 = '" & Replace(sAttributeQuestion, "'", "''") & "'"
        sSQL = sSQL & " AND Attr3 = '" & Replace(sAttributeGroupID, "'", "''") & "'"
        sSQL = sSQL & " AND GroupID = '" & sTable & "'"

        FillAttributeDataset(sSQL, objAttributeDataSet)

        For Each objAttributeDataRow In objAttributeDataSet.Rows

            Dim sAdditionalItem2 As String = ""

            sAttributeValue = objAttributeDataRow("AttrValue").ToString


            If sAttributeValue.Contains("Screws") Then
            End If
        Next


        'filter questions
        sSQL = "SELECT AttrValue FROM Attributes WHERE "
        ' The third wildcard form keeps the product but matches any series. Because it runs last,
        ' its final row is what sAttributeValue holds if the exact query gave nothing usable.
        sSQL = sSQL & "Attr1 = '" & "*All::" & Replace(sComponentProduct, "'", "''") & "::" & Replace(sPartAttachedTo, "'", "''") & "'"
        sSQL = sSQL & " AND Attr2 = '" & Replace(sAttributeQuestion, "'", "''") & "'"
        sSQL = sSQL & " AND Attr3 = '" & Replace(sAttributeGroupID, "'", "''") & "'"
        sSQL = sSQL & " AND GroupID = '" & sTable & "'"

        FillAttributeDataset(sSQL, objAttributeDataSet)

        For Each objAttributeDataRow In objAttributeDataSet.Rows

            Dim sAdditionalItem4 As String = ""
            sAttributeValue = objAttributeDataRow("AttrValue").ToString

            If sAttributeValue.Contains("Screws") Then
            End If
        Next

        ' The exact match wins over every wildcard result, but only when its last row had a
        ' non-empty AttrValue. Otherwise the last wildcard row read stays in place.
        If sSpecificAttributeValue <> "" Then sAttributeValue = sSpecificAttributeValue

        Dim AdditionalItem1ID As String = ""
        ' Each quantity answer key defaults to "0", so an item switched on by a Screws row without
        ' a parsed triple looks up the quantity answer "0".
        Dim AdditionalItem1Select As String = CStr(0)
        Dim sAdditionalItem1PartNumber As String = ""

        Dim AdditionalItem2ID As String = ""
        Dim AdditionalItem2Select As String = CStr(0)
        Dim sAdditionalItem2PartNumber As String = ""

        Dim AdditionalItem3ID As String = ""
        Dim AdditionalItem3Select As String = CStr(0)
        Dim sAdditionalItem3PartNumber As String = ""

        Dim AdditionalItem4ID As String = ""
        Dim AdditionalItem4Select As String = CStr(0)
        Dim sAdditionalItem4PartNumber As String = ""

        Dim AdditionalItem5ID As String = ""
        Dim AdditionalItem5Select As String = CStr(0)
        Dim sAdditionalItem5PartNumber As String = ""

        Dim strArray2() As String

        ' sAttributeValue holds the value of the last exact-match row read, or else the last
        ' row read across the wildcard queries. It stays empty when none of them returned a
        ' row. Splitting an empty string gives one element, so no item is filled.
        strArray2 = Split(sAttributeValue, "::")

        ' Fields 0 and 1 are skipped, and each item takes three fields in turn. For example,
        ' "S::P::H1::PN1::2::H2::PN2::4" splits into 8 fields with UBound 7, which fills items 1
        ' and 2 and leaves items 3 to 5 empty. A partial last triple is ignored.
        If UBound(strArray2) >= 4 Then
            AdditionalItem1ID = strArray2(2)
            sAdditionalItem1PartNumber = strArray2(3)
            AdditionalItem1Select = strArray2(4)
        End If

        If UBound(strArray2) >= 7 Then
            AdditionalItem2ID = strArray2(5)
            sAdditionalItem2PartNumber = strArray2(6)
            AdditionalItem2Select = strArray2(7)
        End If

        If UBound(strArray2) >= 10 Then
            AdditionalItem3ID = strArray2(8)
            sAdditionalItem3PartNumber = strArray2(9)
            AdditionalItem3Select = strArray2(10)
        End If

        If UBound(strArray2) >= 13 Then
            AdditionalItem4ID = strArray2(11)
            sAdditionalItem4PartNumber = strArray2(12)
            AdditionalItem4Select = strArray2(13)
        End If

        If UBound(strArray2) >= 16 Then
            AdditionalItem5ID = strArray2(14)
            sAdditionalItem5PartNumber = strArray2(15)
            AdditionalItem5Select = strArray2(16)
        End If
        'autoselect based on the attribute
        If AdditionalItem1ID <> "" Then bAdditionalItem1 = True
        If AdditionalItem2ID <> "" Then bAdditionalItem2 = True
        If AdditionalItem3ID <> "" Then bAdditionalItem3 = True
        If AdditionalItem4ID <> "" Then bAdditionalItem4 = True
        If AdditionalItem5ID <> "" Then bAdditionalItem5 = True

        ' The item question is shown even if the user has not yet answered it. Its part number and
        ' quantity questions are touched only after a Yes answer.
        If bAdditionalItem1 Then
            AdditionalItem1.Visible = True

            Dim sAdditionalItem1Yes As String
            sAdditionalItem1Yes = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Additional Items", "Additional Item 1", True, "")

            ' The Yes answer is read back from the "Additional Items" section of the source
            ' window. The questions' own current state is not used for this check. HideAllAnswers
            ' runs before the single answer is shown, so only the part number and quantity from
            ' the attribute stay selectable.
            If sAdditionalItem1Yes = "Yes" Then
                AdditionalItem1PartNumber.HideAllAnswers()
                AdditionalItem1Quantity.HideAllAnswers()
                AdditionalItem1PartNumber.Answers(sAdditionalItem1PartNumber).Visible = True
                AdditionalItem1Quantity.Answers(AdditionalItem1Select).Visible = True
                AdditionalItem1PartNumber.Visible = True
                AdditionalItem1Quantity.Visible = True
            End If
        End If

        If bAdditionalItem2 Then
            AdditionalItem2.Visible = True

            Dim sAdditionalItem2Yes As String
            sAdditionalItem2Yes = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Additional Items", "Additional Item 2", True, "")

            If sAdditionalItem2Yes = "Yes" Then
                AdditionalItem2PartNumber.HideAllAnswers()
                AdditionalItem2Quantity.HideAllAnswers()
                AdditionalItem2PartNumber.Answers(sAdditionalItem2PartNumber).Visible = True
                AdditionalItem2Quantity.Answers(AdditionalItem2Select).Visible = True
                AdditionalItem2PartNumber.Visible = True
                AdditionalItem2Quantity.Visible = True
            End If
        End If

        If bAdditionalItem3 Then
            AdditionalItem3.Visible = True

            Dim sAdditionalItem3Yes As String
            sAdditionalItem3Yes = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Additional Items", "Additional Item 3", True, "")

            If sAdditionalItem3Yes = "Yes" Then
                AdditionalItem3PartNumber.HideAllAnswers()
                AdditionalItem3Quantity.HideAllAnswers()
                AdditionalItem3PartNumber.Answers(sAdditionalItem3PartNumber).Visible = True
                AdditionalItem3Quantity.Answers(AdditionalItem3Select).Visible = True
                AdditionalItem3PartNumber.Visible = True
                AdditionalItem3Quantity.Visible = True
            End If
        End If

        If bAdditionalItem4 Then
            AdditionalItem4.Visible = True

            Dim sAdditionalItem4Yes As String
            sAdditionalItem4Yes = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Additional Items", "Additional Item 4", True, "")

            If sAdditionalItem4Yes = "Yes" Then
                AdditionalItem4PartNumber.HideAllAnswers()
                AdditionalItem4Quantity.HideAllAnswers()
                AdditionalItem4PartNumber.Answers(sAdditionalItem4PartNumber).Visible = True
                AdditionalItem4Quantity.Answers(AdditionalItem4Select).Visible = True
                AdditionalItem4PartNumber.Visible = True
                AdditionalItem4Quantity.Visible = True
            End If
        End If

        If bAdditionalItem5 Then
            AdditionalItem5.Visible = True

            Dim sAdditionalItem5Yes As String
            sAdditionalItem5Yes = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Additional Items", "Additional Item 5", True, "")

            If sAdditionalItem5Yes = "Yes" Then
                AdditionalItem5PartNumber.HideAllAnswers()
                AdditionalItem5Quantity.HideAllAnswers()
                AdditionalItem5PartNumber.Answers(sAdditionalItem5PartNumber).Visible = True
                AdditionalItem5Quantity.Answers(AdditionalItem5Select).Visible = True
                AdditionalItem5PartNumber.Visible = True
                AdditionalItem5Quantity.Visible = True
            End If
        End If

        ' Validation runs after all visibility changes, so each question is checked against its
        ' final set of visible answers. Screws is validated here even though this method never
        ' changes its visibility.
        ValidateCurrentQuestion(Screws, Nothing)

        ValidateCurrentQuestion(AdditionalItem1, Nothing)
        ValidateCurrentQuestion(AdditionalItem1PartNumber, Nothing)
        ValidateCurrentQuestion(AdditionalItem1Quantity, Nothing)

        ValidateCurrentQuestion(AdditionalItem2, Nothing)
        ValidateCurrentQuestion(AdditionalItem2PartNumber, Nothing)
        ValidateCurrentQuestion(AdditionalItem2Quantity, Nothing)

        ValidateCurrentQuestion(AdditionalItem3, Nothing)
        ValidateCurrentQuestion(AdditionalItem3PartNumber, Nothing)
        ValidateCurrentQuestion(AdditionalItem3Quantity, Nothing)

        ValidateCurrentQuestion(AdditionalItem4, Nothing)
        ValidateCurrentQuestion(AdditionalItem4PartNumber, Nothing)
        ValidateCurrentQuestion(AdditionalItem4Quantity, Nothing)

        ValidateCurrentQuestion(AdditionalItem5, Nothing)
        ValidateCurrentQuestion(AdditionalItem5PartNumber, Nothing)
        ValidateCurrentQuestion(AdditionalItem5Quantity, Nothing)

    End Sub

End Class
