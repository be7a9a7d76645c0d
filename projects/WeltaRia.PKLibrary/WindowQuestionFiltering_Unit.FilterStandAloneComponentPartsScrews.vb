Imports System.Data.OleDb
Imports System.Array
Partial Public Class WindowQuestionFiltering_Unit
    Inherits WeltaRia.VSAPKLibrary
#Region "Parts"
    ''' <summary>
    ''' Recomputes answer visibility for the eleven questions of one window. It never assigns the
    ''' ByRef parameters themselves; every effect goes through the Question objects passed in, by
    ''' setting Visible on questions and answers, and through ValidateCurrentQuestion at the end.
    ''' The stages run in order and each reads the window's current selection after filtering its
    ''' own question, so reordering them changes which values are fixed in later keys.
    ''' </summary>
    Private Sub FilterStandAloneComponentPartsScrews(ByVal SourceWindow As AWindow, ByRef Series As Question, ByRef SubCategory As Question, ByRef Diameter As Question, ByRef Length As Question, ByRef HeadDriveType As Question, ByRef HeadShape As Question, ByRef ThreadType As Question, ByRef Material As Question, ByRef ScrewColor As Question, ByRef PartNumber As Question, ByRef BasePartNumber As Question)
        ' Filter for Component Parts:Standalone Component Parts:Screws
        '   - Questions
        '       Series
        '       SubCategory
        '       Diameter
        '       Length
        '       Head Drive Type
        '       Head Shape
        '       Thread Type
        '       Material
        '       ScrewColor
        '       PartNumber
        '       BasePartNumber
        ' Load Questions
        If Diameter Is Nothing Then Exit Sub
        ' Together with the Diameter check above, these guards cover the seven attribute questions
        ' whose answer lists are nested inside one another's loops below; if any of them is
        ' missing the method returns before any visibility is changed.
        If Length Is Nothing Then Exit Sub
        If HeadDriveType Is Nothing Then Exit Sub
        If HeadShape Is Nothing Then Exit Sub
        If ThreadType Is Nothing Then Exit Sub
        If Material Is Nothing Then Exit Sub
        If ScrewColor Is Nothing Then Exit Sub
        ' Continue
        Dim SharepointInstalled As Boolean = False
        ' Filtering happens only when CC_IsStandAloneComponentPartsScrews returns True for the
        ' window; otherwise the method ends without touching any question and without calling
        ' ValidateCurrentQuestion.
        If (CC_IsStandAloneComponentPartsScrews(SourceWindow) = True) Then
            ' Standalone Component Parts:Screws
            SharepointInstalled = True
            ' Next Question...
            Dim LastQuestionAnswered As String = ""
            ' show all questions
            If SharepointInstalled = True Then
                ' Every question except BasePartNumber is shown here; the stages below then decide
                ' which answers inside each question remain visible.
                Series.Visible = True
                SubCategory.Visible = True
                Diameter.Visible = True
                Length.Visible = True
                HeadDriveType.Visible = True
                HeadShape.Visible = True
                ThreadType.Visible = True
                Material.Visible = True
                ScrewColor.Visible = True
                PartNumber.Visible = True
            End If
            ' These hold the back-end name of the answer being tried at each loop level; they are
            ' overwritten on every iteration and spliced into the query keys.
            Dim SeriesValue As String = ""
            Dim SubCategoryValue As String = ""
            Dim DiameterValue As String = ""
            Dim LengthValue As String = ""
            Dim HeadDriveTypeValue As String = ""
            Dim HeadShapeValue As String = ""
            Dim ThreadTypeValue As String = ""
            Dim MaterialValue As String = ""
            Dim ScrewColorValue As String = ""
            ' set series visiblity
            Dim AttributeValue As String = ""
            ' Begin 
            Series.Visible = True
            ' Series starts with all its answers hidden, and the loop below shows each that has a
            ' row. The "*All" answer is stored as a wildcard key rather than a real series.
            Series.HideAllAnswers()
            Series.Answers("*All").Visible = False
            ' AnswersFound stays False through all the visibility stages and is only set by a
            ' non-empty result from one of the part-number lookups near the end.
            Dim AnswersFound As Boolean = False
            ' Series
            Dim tbl_AttributeData As DataTable = Nothing
            ' tbl_AttributeData, row_Attribute and MySql are shared by every query in the method;
            ' MySql is rebuilt from its first clause before each query, so no earlier condition
            ' carries over.
            Dim row_Attribute As DataRow = Nothing
            Dim MySql As String
            '   SubCategory
            For Each SeriesAnswer As Answer In Series.Answers
                ' A series answer becomes visible when any pairing with any sub-category answer,
                ' or any wildcard form of that pairing, has a non-empty AttrValue. With 6 series
                ' and 5 sub-category answers this loop issues 6 × 5 × 4 = 120 queries.
                SeriesValue = SeriesAnswer.BackendName
                For Each SubCategoryAnswer As Answer In SubCategory.Answers
                    SubCategoryValue = SubCategoryAnswer.BackendName
                    '       ***NOTE: Check all possibilities and hide answer only if all are blank
                    ' Test 1
                    MySql = "SELECT AttrValue FROM Attributes WHERE "
                    ' Attr1 holds series and sub-category joined by '::', with single quotes
                    ' doubled for the SQL literal; series S1 with sub-category O'Ring gives Attr1
                    ' = 'S1::O''Ring'.
                    MySql = MySql & "Attr1 = '" & Replace(SeriesValue, "'", "''") & "::" & Replace(SubCategoryValue, "'", "''") & "'"
                    ' Every query in this method carries this same GroupID condition, and the
                    ' part-number lookup below passes the same group as the string "340".
                    MySql = MySql & " AND GroupID = 340"
                    ' The table variable is read through its Rows right after this call, so the
                    ' call must leave a result table in it; these rows decide Test 1.
                    FillAttributeDataset(MySql, tbl_AttributeData)
                    ' Within these row loops answers are only switched on, never off, so an answer
                    ' hidden beforehand stays hidden unless some test finds a matching row;
                    ' further matching rows just set Visible to True again.
                    For Each row_Attribute In tbl_AttributeData.Rows
                        AttributeValue = row_Attribute.Item("AttrValue").ToString()
                        ' In the series stage any non-empty AttrValue counts, "0" included;
                        ' several later stages also reject "0".
                        If AttributeValue <> "" Then
                            SeriesAnswer.Visible = True
                        End If
                    Next
                    ' Test 2 
                    MySql = "SELECT AttrValue FROM Attributes WHERE "
                    ' This key depends on neither the series nor the sub-category being tried, so
                    ' a single non-empty '*All::*All' row makes every series answer visible.
                    MySql = MySql & "Attr1 = '*All::*All'"
                    MySql = MySql & " AND GroupID = 340"
                    tbl_AttributeData = Nothing
                    row_Attribute = Nothing
                    FillAttributeDataset(MySql, tbl_AttributeData)
                    For Each row_Attribute In tbl_AttributeData.Rows
                        AttributeValue = row_Attribute.Item("AttrValue").ToString()
                        If AttributeValue <> "" Then
                            SeriesAnswer.Visible = True
                        End If
                    Next
                    ' Test 3
                    MySql = "SELECT AttrValue FROM Attributes WHERE "
                    ' Wildcard in the sub-category half: a row keyed to this series for all
                    ' sub-categories shows the series whichever sub-category it is paired with.
                    MySql = MySql & "Attr1 = '" & Replace(SeriesValue, "'", "''") & "::*All'"
                    MySql = MySql & " AND GroupID = 340"
                    tbl_AttributeData = Nothing
                    row_Attribute = Nothing
                    FillAttributeDataset(MySql, tbl_AttributeData)
                    For Each row_Attribute In tbl_AttributeData.Rows
                        AttributeValue = row_Attribute.Item("AttrValue").ToString()
                        If AttributeValue <> "" Then
                            SeriesAnswer.Visible = True
                        End If
                    Next
                    ' Test 4
                    MySql = "SELECT AttrValue FROM Attributes WHERE "
                    ' Wildcard in the series half: because every series is paired with every
                    ' sub-category, one non-empty '*All::' row for any sub-category shows all
                    ' series answers.
                    MySql = MySql & "Attr1 = '*All::" & Replace(SubCategoryValue, "'", "''") & "'"
                    MySql = MySql & " AND GroupID = 340"
                    tbl_AttributeData = Nothing
                    row_Attribute = Nothing
                    FillAttributeDataset(MySql, tbl_AttributeData)
                    For Each row_Attribute In tbl_AttributeData.Rows
                        AttributeValue = row_Attribute.Item("AttrValue").ToString()
                        If AttributeValue <> "" Then
                            SeriesAnswer.Visible = True
                        End If
                    Next
                Next
            Next
            ' The outer loop also visits the "*All" answer itself and the tests can make it
            ' visible, so it is hidden again once the loop is done.
            Series.Answers("*All").Visible = False
            ' The window's current series is read only after series visibility is settled, and is
            ' then fixed in the first half of Attr1 for the sub-category stage, every dimension
            ' stage and the part-number lookup.
            Dim LastSelectedSeries As String = GetQuestionCurrentBackEndValue(SourceWindow, "Component Parts", "Component Series", True, "")
            ' Sub-category answers are judged against the current series alone rather than every
            ' series, using the same four key forms as the stage above.
            If Not SubCategory Is Nothing Then
                SubCategory.HideAllAnswers()
                For Each SubCategoryAnswer As Answer In SubCategory.Answers
                    SubCategoryValue = SubCategoryAnswer.BackendName
                    '       ***NOTE: Check all possibilities and hide answer only if all are blank
                    ' Test 1
                    MySql = "SELECT AttrValue FROM Attributes WHERE "
                    ' Series S1 with sub-category answer Flat gives Attr1 = 'S1::Flat'.
                    MySql = MySql & "Attr1 = '" & Replace(LastSelectedSeries, "'", "''") & "::" & Replace(SubCategoryValue, "'", "''") & "'"
                    MySql = MySql & " AND GroupID = 340"
                    FillAttributeDataset(MySql, tbl_AttributeData)
                    For Each row_Attribute In tbl_AttributeData.Rows
                        AttributeValue = row_Attribute.Item("AttrValue").ToString()
                        If AttributeValue <> "" Then
                            SubCategoryAnswer.Visible = True
                        End If
                    Next
                    ' Test 2 
                    MySql = "SELECT AttrValue FROM Attributes WHERE "
                    ' As in the series stage, one non-empty '*All::*All' row shows every
                    ' sub-category answer, since this key ignores the answer being tried.
                    MySql = MySql & "Attr1 = '*All::*All'"
                    MySql = MySql & " AND GroupID = 340"
                    tbl_AttributeData = Nothing
                    row_Attribute = Nothing
                    FillAttributeDataset(MySql, tbl_AttributeData)
                    For Each row_Attribute In tbl_AttributeData.Rows
                        AttributeValue = row_Attribute.Item("AttrValue").ToString()
                        If AttributeValue <> "" Then
                            SubCategoryAnswer.Visible = True
                        End If
                    Next
                    ' Test 3
                    MySql = "SELECT AttrValue FROM Attributes WHERE "
                    ' This key also ignores the sub-category answer, so a row for the current
                    ' series under all sub-categories shows every sub-category answer.
                    MySql = MySql & "Attr1 = '" & Replace(LastSelectedSeries, "'", "''") & "::*All'"
                    MySql = MySql & " AND GroupID = 340"
                    tbl_AttributeData = Nothing
                    row_Attribute = Nothing
                    FillAttributeDataset(MySql, tbl_AttributeData)
                    For Each row_Attribute In tbl_AttributeData.Rows
                        AttributeValue = row_Attribute.Item("AttrValue").ToString()
                        If AttributeValue <> "" Then
                            SubCategoryAnswer.Visible = True
                        End If
                    Next
                    ' Test 4
                    MySql = "SELECT AttrValue FROM Attributes WHERE "
                    ' Only the sub-category answer is in this key, so such a row shows the answer
                    ' even when the current series has no row of its own.
                    MySql = MySql & "Attr1 = '*All::" & Replace(SubCategoryValue, "'", "''") & "'"
                    MySql = MySql & " AND GroupID = 340"
                    tbl_AttributeData = Nothing
                    row_Attribute = Nothing
                    FillAttributeDataset(MySql, tbl_AttributeData)
                    For Each row_Attribute In tbl_AttributeData.Rows
                        AttributeValue = row_Attribute.Item("AttrValue").ToString()
                        If AttributeValue <> "" Then
                            SubCategoryAnswer.Visible = True
                        End If
                    Next
                Next
                ' The loop visits the "*All" answer too and may have shown it, so it is hidden
                ' again afterwards.
                SubCategory.Answers("*All").Visible = False
            End If
            ' From here on the second half of Attr1 is the window's Component Product value rather
            ' than a SubCategory answer; every later Attr1 key is series::product or one of its
            ' '*All' forms.
            Dim ComponentProduct As String = GetQuestionCurrentBackEndValue(SourceWindow, "Component Parts", "Component Product", True, "")
            Dim ComponentColorValue As String = GetQuestionCurrentBackEndValue(SourceWindow, "Component Parts", "Color", True, "")
            Dim Key As String = "-"
            ' The same window typed as WeltaRia.Window, the type PK_LookupAttribute is called with
            ' in the part-number stage.
            Dim SourceScreen As WeltaRia.Window = SourceWindow
            ' last selected values
            Dim LastSelectedDiameter As String = ""
            ' Each of these receives the window's current selection once its own stage has
            ' finished, and from then on stands in for that dimension in the Attr2 and Attr3 keys
            ' of all later stages.
            Dim LastSelectedLength As String = ""
            Dim LastSelectedHeadDriveTypes As String = ""
            Dim LastSelectedHeadShape As String = ""
            Dim LastSelectedThreadType As String = ""
            Dim LastSelectedMaterial As String = ""
            ' Diameter
            If Not Diameter Is Nothing Then
                ' Diameter answers are judged by trying every combination of the other dimension
                ' answers. With 4 answers in each of the five lists the nested loops reach 4^5 =
                ' 1024 combinations at 4 queries each, 4096 queries in all.
                Diameter.Answers.HideAllAnswers()
                '   Length
                For Each DiameterAnswer As Answer In Diameter.Answers
                    ' A diameter answer stays visible when any combination of length, head drive
                    ' type, head shape and thread type answers, under any of the four Attr1 forms,
                    ' has a non-empty AttrValue.
                    DiameterValue = DiameterAnswer.BackendName
                    '   HeadDriveType
                    For Each LengthAnswer As Answer In Length.Answers
                        LengthValue = LengthAnswer.BackendName
                        '   Head Shape 
                        For Each HeadDriveTypeAnswer As Answer In HeadDriveType.Answers
                            HeadDriveTypeValue = HeadDriveTypeAnswer.BackendName
                            '   Thread Type
                            For Each HeadShapeAnswer As Answer In HeadShape.Answers
                                HeadShapeValue = HeadShapeAnswer.BackendName
                                '                 Thread Type 
                                For Each ThreadTypeAnswer As Answer In ThreadType.Answers
                                    ThreadTypeValue = ThreadTypeAnswer.BackendName
                                    '       ***NOTE: Check all possibilities and hide answer only if all are blank
                                    ' Test 1
                                    MySql = "SELECT AttrValue FROM Attributes WHERE "
                                    ' Attr1 is the current series with the component product;
                                    ' series S1 and product P give 'S1::P'.
                                    MySql = MySql & "Attr1 = '" & Replace(LastSelectedSeries, "'", "''") & "::" & Replace(ComponentProduct, "'", "''") & "'"
                                    ' Attr2 joins five values with '::' in a fixed order:
                                    ' diameter, length, head drive type, head shape, thread type.
                                    ' Diameter 6, length 20, drive Hex, shape Pan and thread Fine
                                    ' give '6::20::Hex::Pan::Fine'.
                                    MySql = MySql & " AND Attr2 = '" & Replace(DiameterValue, "'", "''") & "::" & Replace(LengthValue, "'", "''") & "::" & Replace(HeadDriveTypeValue, "'", "''") & "::" & Replace(HeadShapeValue, "'", "''") & "::" & Replace(ThreadTypeValue, "'", "''") & "'"
                                    MySql = MySql & " AND GroupID = 340"
                                    tbl_AttributeData = Nothing
                                    row_Attribute = Nothing
                                    FillAttributeDataset(MySql, tbl_AttributeData)
                                    For Each row_Attribute In tbl_AttributeData.Rows
                                        AttributeValue = row_Attribute.Item("AttrValue").ToString()
                                        If AttributeValue <> "" Then
                                            ' Every test in the diameter stage accepts any
                                            ' non-empty AttrValue, "0" included.
                                            DiameterAnswer.Visible = True
                                        End If
                                    Next
                                    ' Test 2
                                    MySql = "SELECT AttrValue FROM Attributes WHERE "
                                    ' Attr2 stays exact in every test; only Attr1 takes wildcard
                                    ' forms, here any series with this product, giving '*All::P'
                                    ' for product P.
                                    MySql = MySql & "Attr1 = '*All::" & Replace(ComponentProduct, "'", "''") & "'"
                                    MySql = MySql & " AND Attr2 = '" & Replace(DiameterValue, "'", "''") & "::" & Replace(LengthValue, "'", "''") & "::" & Replace(HeadDriveTypeValue, "'", "''") & "::" & Replace(HeadShapeValue, "'", "''") & "::" & Replace(ThreadTypeValue, "'", "''") & "'"
                                    MySql = MySql & " AND GroupID = 340"
                                    tbl_AttributeData = Nothing
                                    row_Attribute = Nothing
                                    FillAttributeDataset(MySql, tbl_AttributeData)
                                    For Each row_Attribute In tbl_AttributeData.Rows
                                        AttributeValue = row_Attribute.Item("AttrValue").ToString()
                                        If AttributeValue <> "" Then
                                            DiameterAnswer.Visible = True
                                        End If
                                    Next
                                    ' Test 3
                                    MySql = "SELECT AttrValue FROM Attributes WHERE "
                                    ' Current series with any product, e.g. 'S1::*All'; Attr2 is
                                    ' the same combination as in the tests above.
                                    MySql = MySql & "Attr1 = '" & Replace(LastSelectedSeries, "'", "''") & "::*All'"
                                    MySql = MySql & " AND Attr2 = '" & Replace(DiameterValue, "'", "''") & "::" & Replace(LengthValue, "'", "''") & "::" & Replace(HeadDriveTypeValue, "'", "''") & "::" & Replace(HeadShapeValue, "'", "''") & "::" & Replace(ThreadTypeValue, "'", "''") & "'"
                                    MySql = MySql & " AND GroupID = 340"
                                    tbl_AttributeData = Nothing
                                    row_Attribute = Nothing
                                    FillAttributeDataset(MySql, tbl_AttributeData)
                                    For Each row_Attribute In tbl_AttributeData.Rows
                                        AttributeValue = row_Attribute.Item("AttrValue").ToString()
                                        If AttributeValue <> "" Then
                                            DiameterAnswer.Visible = True
                                        End If
                                    Next
                                    ' Test 4
                                    MySql = "SELECT AttrValue FROM Attributes WHERE "
                                    ' Both halves of Attr1 are wildcards, so only the Attr2
                                    ' combination decides this test.
                                    MySql = MySql & "Attr1 = '*All::*All'"
                                    MySql = MySql & " AND Attr2 = '" & Replace(DiameterValue, "'", "''") & "::" & Replace(LengthValue, "'", "''") & "::" & Replace(HeadDriveTypeValue, "'", "''") & "::" & Replace(HeadShapeValue, "'", "''") & "::" & Replace(ThreadTypeValue, "'", "''") & "'"
                                    MySql = MySql & " AND GroupID = 340"
                                    tbl_AttributeData = Nothing
                                    row_Attribute = Nothing
                                    FillAttributeDataset(MySql, tbl_AttributeData)
                                    For Each row_Attribute In tbl_AttributeData.Rows
                                        AttributeValue = row_Attribute.Item("AttrValue").ToString()
                                        If AttributeValue <> "" Then
                                            DiameterAnswer.Visible = True
                                        End If
                                    Next
                                    ' End Test
                                Next
                            Next
                        Next
                    Next
                Next
            End If
            ' Read after the diameter answers are settled; from here on diameter is no longer
            ' enumerated but fixed at this value in the first Attr2 slot.
            LastSelectedDiameter = GetQuestionCurrentBackEndValue(SourceWindow, "Component Parts", "Diameter", True, "")
            ' Length
            If Not Length Is Nothing Then
                ' With diameter fixed, each length answer is tried against every combination of
                ' the three later dimensions; 4 answers in each list give 4 × 4 × 4 × 4 = 256
                ' combinations and 1024 queries.
                Length.Answers.HideAllAnswers()
                '   HeadDriveType
                For Each LengthAnswer As Answer In Length.Answers
                    LengthValue = LengthAnswer.BackendName
                    '   Head Shape 
                    For Each HeadDriveTypeAnswer As Answer In HeadDriveType.Answers
                        HeadDriveTypeValue = HeadDriveTypeAnswer.BackendName
                        '   Thread Type
                        For Each HeadShapeAnswer As Answer In HeadShape.Answers
                            HeadShapeValue = HeadShapeAnswer.BackendName
                            '                 Thread Type 
                            For Each ThreadTypeAnswer As Answer In ThreadType.Answers
                                ThreadTypeValue = ThreadTypeAnswer.BackendName
                                '       ***NOTE: Check all possibilities and hide answer only if all are blank
                                ' Test 1
                                MySql = "SELECT AttrValue FROM Attributes WHERE "
                                MySql = MySql & "Attr1 = '" & Replace(LastSelectedSeries, "'", "''") & "::" & Replace(ComponentProduct, "'", "''") & "'"
                                ' The first Attr2 slot now holds the current diameter; with
                                ' diameter 6 and length answer 25 the key begins '6::25::'.
                                MySql = MySql & " AND Attr2 = '" & Replace(LastSelectedDiameter, "'", "''") & "::" & Replace(LengthValue, "'", "''") & "::" & Replace(HeadDriveTypeValue, "'", "''") & "::" & Replace(HeadShapeValue, "'", "''") & "::" & Replace(ThreadTypeValue, "'", "''") & "'"
                                MySql = MySql & " AND GroupID = 340"
                                tbl_AttributeData = Nothing
                                row_Attribute = Nothing
                                FillAttributeDataset(MySql, tbl_AttributeData)
                                For Each row_Attribute In tbl_AttributeData.Rows
                                    AttributeValue = row_Attribute.Item("AttrValue").ToString()
                                    ' In the length stage tests 1, 3 and 4 reject an AttrValue of
                                    ' "0" while Test 2 accepts it, so a "0" row can show a length
                                    ' answer only through the '*All::product' key.
                                    If (AttributeValue <> "") And (AttributeValue <> "0") Then
                                        LengthAnswer.Visible = True
                                    End If
                                Next
                                ' Test 2
                                MySql = "SELECT AttrValue FROM Attributes WHERE "
                                ' Any series with the component product; this is the one test in
                                ' this stage that counts a "0" AttrValue.
                                MySql = MySql & "Attr1 = '*All::" & Replace(ComponentProduct, "'", "''") & "'"
                                MySql = MySql & " AND Attr2 = '" & Replace(LastSelectedDiameter, "'", "''") & "::" & Replace(LengthValue, "'", "''") & "::" & Replace(HeadDriveTypeValue, "'", "''") & "::" & Replace(HeadShapeValue, "'", "''") & "::" & Replace(ThreadTypeValue, "'", "''") & "'"
                                MySql = MySql & " AND GroupID = 340"
                                tbl_AttributeData = Nothing
                                row_Attribute = Nothing
                                FillAttributeDataset(MySql, tbl_AttributeData)
                                For Each row_Attribute In tbl_AttributeData.Rows
                                    AttributeValue = row_Attribute.Item("AttrValue").ToString()
                                    If AttributeValue <> "" Then
                                        LengthAnswer.Visible = True
                                    End If
                                Next
                                ' Test 3
                                MySql = "SELECT AttrValue FROM Attributes WHERE "
                                ' Current series with any product, checked with the same "0"
                                ' rejection as Test 1.
                                MySql = MySql & "Attr1 = '" & Replace(LastSelectedSeries, "'", "''") & "::*All'"
                                MySql = MySql & " AND Attr2 = '" & Replace(LastSelectedDiameter, "'", "''") & "::" & Replace(LengthValue, "'", "''") & "::" & Replace(HeadDriveTypeValue, "'", "''") & "::" & Replace(HeadShapeValue, "'", "''") & "::" & Replace(ThreadTypeValue, "'", "''") & "'"
                                MySql = MySql & " AND GroupID = 340"
                                tbl_AttributeData = Nothing
                                row_Attribute = Nothing
                                FillAttributeDataset(MySql, tbl_AttributeData)
                                For Each row_Attribute In tbl_AttributeData.Rows
                                    AttributeValue = row_Attribute.Item("AttrValue").ToString()
                                    If (AttributeValue <> "") And (AttributeValue <> "0") Then
                                        LengthAnswer.Visible = True
                                    End If
                                Next
                                ' Test 4
                                MySql = "SELECT AttrValue FROM Attributes WHERE "
                                ' Only the Attr2 combination decides this test, since both Attr1
                                ' halves are wildcards.
                                MySql = MySql & "Attr1 = '*All::*All'"
                                MySql = MySql & " AND Attr2 = '" & Replace(LastSelectedDiameter, "'", "''") & "::" & Replace(LengthValue, "'", "''") & "::" & Replace(HeadDriveTypeValue, "'", "''") & "::" & Replace(HeadShapeValue, "'", "''") & "::" & Replace(ThreadTypeValue, "'", "''") & "'"
                                MySql = MySql & " AND GroupID = 340"
                                tbl_AttributeData = Nothing
                                row_Attribute = Nothing
                                FillAttributeDataset(MySql, tbl_AttributeData)
                                For Each row_Attribute In tbl_AttributeData.Rows
                                    AttributeValue = row_Attribute.Item("AttrValue").ToString()
                                    If (AttributeValue <> "") And (AttributeValue <> "0") Then
                                        LengthAnswer.Visible = True
                                    End If
                                Next
                                ' End Test
                            Next
                        Next
                    Next
                Next
            End If
            ' Length is now fixed as well, in the second Attr2 slot; the next stage enumerates
            ' only head drive type, head shape and thread type.
            LastSelectedLength = GetQuestionCurrentBackEndValue(SourceWindow, "Component Parts", "Length", True, "")
            ' Head Drive Types
            If Not HeadDriveType Is Nothing Then
                ' With diameter and length fixed the loops cover head drive type × head shape ×
                ' thread type; 4 answers each gives 64 combinations and 256 queries.
                HeadDriveType.Answers.HideAllAnswers()
                ' Head Drive Type
                For Each HeadDriveTypeAnswer As Answer In HeadDriveType.Answers
                    HeadDriveTypeValue = HeadDriveTypeAnswer.BackendName
                    '   Head Shape 
                    For Each HeadShapeAnswer As Answer In HeadShape.Answers
                        HeadShapeValue = HeadShapeAnswer.BackendName
                        '                 Thread Type 
                        For Each ThreadTypeAnswer As Answer In ThreadType.Answers
                            ThreadTypeValue = ThreadTypeAnswer.BackendName
                            '       ***NOTE: Check all possibilities and hide answer only if all are blank
                            ' Test 1
                            MySql = "SELECT AttrValue FROM Attributes WHERE "
                            MySql = MySql & "Attr1 = '" & Replace(LastSelectedSeries, "'", "''") & "::" & Replace(ComponentProduct, "'", "''") & "'"
                            ' Attr2 starts with the current diameter and length, e.g. '6::20::',
                            ' followed by the drive, shape and thread answers being tried.
                            MySql = MySql & " AND Attr2 = '" & Replace(LastSelectedDiameter, "'", "''") & "::" & Replace(LastSelectedLength, "'", "''") & "::" & Replace(HeadDriveTypeValue, "'", "''") & "::" & Replace(HeadShapeValue, "'", "''") & "::" & Replace(ThreadTypeValue, "'", "''") & "'"
                            MySql = MySql & " AND GroupID = 340"
                            tbl_AttributeData = Nothing
                            row_Attribute = Nothing
                            FillAttributeDataset(MySql, tbl_AttributeData)
                            For Each row_Attribute In tbl_AttributeData.Rows
                                AttributeValue = row_Attribute.Item("AttrValue").ToString()
                                ' As in the length stage, "0" is rejected in tests 1, 3 and 4 and
                                ' accepted only by Test 2.
                                If (AttributeValue <> "") And (AttributeValue <> "0") Then
                                    HeadDriveTypeAnswer.Visible = True
                                End If
                            Next
                            ' Test 2
                            MySql = "SELECT AttrValue FROM Attributes WHERE "
                            ' Any series with the component product, e.g. '*All::P'; here any
                            ' non-empty value, "0" included, shows the answer.
                            MySql = MySql & "Attr1 = '*All::" & Replace(ComponentProduct, "'", "''") & "'"
                            MySql = MySql & " AND Attr2 = '" & Replace(LastSelectedDiameter, "'", "''") & "::" & Replace(LastSelectedLength, "'", "''") & "::" & Replace(HeadDriveTypeValue, "'", "''") & "::" & Replace(HeadShapeValue, "'", "''") & "::" & Replace(ThreadTypeValue, "'", "''") & "'"
                            MySql = MySql & " AND GroupID = 340"
                            tbl_AttributeData = Nothing
                            row_Attribute = Nothing
                            FillAttributeDataset(MySql, tbl_AttributeData)
                            For Each row_Attribute In tbl_AttributeData.Rows
                                AttributeValue = row_Attribute.Item("AttrValue").ToString()
                                If AttributeValue <> "" Then
                                    HeadDriveTypeAnswer.Visible = True
                                End If
                            Next
                            ' Test 3
                            MySql = "SELECT AttrValue FROM Attributes WHERE "
                            MySql = MySql & "Attr1 = '" & Replace(LastSelectedSeries, "'", "''") & "::*All'"
                            MySql = MySql & " AND Attr2 = '" & Replace(LastSelectedDiameter, "'", "''") & "::" & Replace(LastSelectedLength, "'", "''") & "::" & Replace(HeadDriveTypeValue, "'", "''") & "::" & Replace(HeadShapeValue, "'", "''") & "::" & Replace(ThreadTypeValue, "'", "''") & "'"
                            MySql = MySql & " AND GroupID = 340"
                            tbl_AttributeData = Nothing
                            row_Attribute = Nothing
                            FillAttributeDataset(MySql, tbl_AttributeData)
                            For Each row_Attribute In tbl_AttributeData.Rows
                                AttributeValue = row_Attribute.Item("AttrValue").ToString()
                                If (AttributeValue <> "") And (AttributeValue <> "0") Then
                                    HeadDriveTypeAnswer.Visible = True
                                End If
                            Next
                            ' Test 4
                            MySql = "SELECT AttrValue FROM Attributes WHERE "
                            ' Both Attr1 halves are wildcards, so a head drive type is shown from
                            ' Attr2 alone when the row value is neither empty nor "0".
                            MySql = MySql & "Attr1 = '*All::*All'"
                            MySql = MySql & " AND Attr2 = '" & Replace(LastSelectedDiameter, "'", "''") & "::" & Replace(LastSelectedLength, "'", "''") & "::" & Replace(HeadDriveTypeValue, "'", "''") & "::" & Replace(HeadShapeValue, "'", "''") & "::" & Replace(ThreadTypeValue, "'", "''") & "'"
                            MySql = MySql & " AND GroupID = 340"
                            tbl_AttributeData = Nothing
                            row_Attribute = Nothing
                            FillAttributeDataset(MySql, tbl_AttributeData)
                            For Each row_Attribute In tbl_AttributeData.Rows
                                AttributeValue = row_Attribute.Item("AttrValue").ToString()
                                If (AttributeValue <> "") And (AttributeValue <> "0") Then
                                    HeadDriveTypeAnswer.Visible = True
                                End If
                            Next
                            ' End Test
                        Next
                    Next
                Next
            End If
            ' The head drive type is fixed from here on in the third Attr2 slot.
            LastSelectedHeadDriveTypes = GetQuestionCurrentBackEndValue(SourceWindow, "Component Parts", "Head Drive Type", True, "")
            ' Head Shape Types
            If Not HeadShape Is Nothing Then
                ' Only head shape and thread type are enumerated now; 4 answers each gives 16
                ' combinations and 64 queries.
                HeadShape.Answers.HideAllAnswers()
                For Each HeadShapeAnswer As Answer In HeadShape.Answers
                    HeadShapeValue = HeadShapeAnswer.BackendName
                    '                 Thread Type 
                    For Each ThreadTypeAnswer As Answer In ThreadType.Answers
                        ThreadTypeValue = ThreadTypeAnswer.BackendName
                        '       ***NOTE: Check all possibilities and hide answer only if all are blank
                        ' Test 1
                        MySql = "SELECT AttrValue FROM Attributes WHERE "
                        MySql = MySql & "Attr1 = '" & Replace(LastSelectedSeries, "'", "''") & "::" & Replace(ComponentProduct, "'", "''") & "'"
                        ' With diameter 6, length 20 and drive Hex already selected, Attr2 reads
                        ' '6::20::Hex::' followed by the head shape and thread type answers being
                        ' tried.
                        MySql = MySql & " AND Attr2 = '" & Replace(LastSelectedDiameter, "'", "''") & "::" & Replace(LastSelectedLength, "'", "''") & "::" & Replace(LastSelectedHeadDriveTypes, "'", "''") & "::" & Replace(HeadShapeValue, "'", "''") & "::" & Replace(ThreadTypeValue, "'", "''") & "'"
                        MySql = MySql & " AND GroupID = 340"
                        tbl_AttributeData = Nothing
                        row_Attribute = Nothing
                        FillAttributeDataset(MySql, tbl_AttributeData)
                        For Each row_Attribute In tbl_AttributeData.Rows
                            AttributeValue = row_Attribute.Item("AttrValue").ToString()
                            ' Same "0" handling as the two previous stages: only Test 2 accepts
                            ' it.
                            If (AttributeValue <> "") And (AttributeValue <> "0") Then
                                HeadShapeAnswer.Visible = True
                            End If
                        Next
                        ' Test 2
                        MySql = "SELECT AttrValue FROM Attributes WHERE "
                        MySql = MySql & "Attr1 = '*All::" & Replace(ComponentProduct, "'", "''") & "'"
                        MySql = MySql & " AND Attr2 = '" & Replace(LastSelectedDiameter, "'", "''") & "::" & Replace(LastSelectedLength, "'", "''") & "::" & Replace(LastSelectedHeadDriveTypes, "'", "''") & "::" & Replace(HeadShapeValue, "'", "''") & "::" & Replace(ThreadTypeValue, "'", "''") & "'"
                        MySql = MySql & " AND GroupID = 340"
                        tbl_AttributeData = Nothing
                        row_Attribute = Nothing
                        FillAttributeDataset(MySql, tbl_AttributeData)
                        For Each row_Attribute In tbl_AttributeData.Rows
                            AttributeValue = row_Attribute.Item("AttrValue").ToString()
                            If AttributeValue <> "" Then
                                HeadShapeAnswer.Visible = True
                            End If
                        Next
                        ' Test 3
                        MySql = "SELECT AttrValue FROM Attributes WHERE "
                        MySql = MySql & "Attr1 = '" & Replace(LastSelectedSeries, "'", "''") & "::*All'"
                        MySql = MySql & " AND Attr2 = '" & Replace(LastSelectedDiameter, "'", "''") & "::" & Replace(LastSelectedLength, "'", "''") & "::" & Replace(LastSelectedHeadDriveTypes, "'", "''") & "::" & Replace(HeadShapeValue, "'", "''") & "::" & Replace(ThreadTypeValue, "'", "''") & "'"
                        MySql = MySql & " AND GroupID = 340"
                        tbl_AttributeData = Nothing
                        row_Attribute = Nothing
                        FillAttributeDataset(MySql, tbl_AttributeData)
                        For Each row_Attribute In tbl_AttributeData.Rows
                            AttributeValue = row_Attribute.Item("AttrValue").ToString()
                            If (AttributeValue <> "") And (AttributeValue <> "0") Then
                                HeadShapeAnswer.Visible = True
                            End If
                        Next
                        ' Test 4
                        MySql = "SELECT AttrValue FROM Attributes WHERE "
                        ' Attr1 is fully wildcarded, so only the Attr2 combination decides this
                        ' test.
                        MySql = MySql & "Attr1 = '*All::*All'"
                        MySql = MySql & " AND Attr2 = '" & Replace(LastSelectedDiameter, "'", "''") & "::" & Replace(LastSelectedLength, "'", "''") & "::" & Replace(LastSelectedHeadDriveTypes, "'", "''") & "::" & Replace(HeadShapeValue, "'", "''") & "::" & Replace(ThreadTypeValue, "'", "''") & "'"
                        MySql = MySql & " AND GroupID = 340"
                        tbl_AttributeData = Nothing
                        row_Attribute = Nothing
                        FillAttributeDataset(MySql, tbl_AttributeData)
                        For Each row_Attribute In tbl_AttributeData.Rows
                            AttributeValue = row_Attribute.Item("AttrValue").ToString()
                            If (AttributeValue <> "") And (AttributeValue <> "0") Then
                                HeadShapeAnswer.Visible = True
                            End If
                        Next
                        ' End Test
                    Next
                Next
            End If
            ' Head shape is now fixed; only the thread type slot of Attr2 still varies.
            LastSelectedHeadShape = GetQuestionCurrentBackEndValue(SourceWindow, "Component Parts", "Head Shape", True, "")
            ' Thread Types
            If Not ThreadType Is Nothing Then
                ' Each thread type answer is checked with four queries and no inner loop, since
                ' the other four Attr2 slots are already fixed.
                ThreadType.Answers.HideAllAnswers()
                ' Thread Type
                For Each ThreadTypeAnswer As Answer In ThreadType.Answers
                    ThreadTypeValue = ThreadTypeAnswer.BackendName
                    '       ***NOTE: Check all possibilities and hide answer only if all are blank
                    ' Test 1
                    MySql = "SELECT AttrValue FROM Attributes WHERE "
                    MySql = MySql & "Attr1 = '" & Replace(LastSelectedSeries, "'", "''") & "::" & Replace(ComponentProduct, "'", "''") & "'"
                    ' All Attr2 slots except the last come from the window, e.g.
                    ' '6::20::Hex::Pan::' followed by the thread type answer being tried.
                    MySql = MySql & " AND Attr2 = '" & Replace(LastSelectedDiameter, "'", "''") & "::" & Replace(LastSelectedLength, "'", "''") & "::" & Replace(LastSelectedHeadDriveTypes, "'", "''") & "::" & Replace(LastSelectedHeadShape, "'", "''") & "::" & Replace(ThreadTypeValue, "'", "''") & "'"
                    MySql = MySql & " AND GroupID = 340"
                    tbl_AttributeData = Nothing
                    row_Attribute = Nothing
                    FillAttributeDataset(MySql, tbl_AttributeData)
                    For Each row_Attribute In tbl_AttributeData.Rows
                        AttributeValue = row_Attribute.Item("AttrValue").ToString()
                        ' Only Test 2 of this stage accepts an AttrValue of "0"; tests 1, 3 and 4
                        ' reject it.
                        If (AttributeValue <> "") And (AttributeValue <> "0") Then
                            ThreadTypeAnswer.Visible = True
                        End If
                    Next
                    ' Test 2
                    MySql = "SELECT AttrValue FROM Attributes WHERE "
                    ' Any series with the component product; any non-empty AttrValue counts here.
                    MySql = MySql & "Attr1 = '*All::" & Replace(ComponentProduct, "'", "''") & "'"
                    MySql = MySql & " AND Attr2 = '" & Replace(LastSelectedDiameter, "'", "''") & "::" & Replace(LastSelectedLength, "'", "''") & "::" & Replace(LastSelectedHeadDriveTypes, "'", "''") & "::" & Replace(LastSelectedHeadShape, "'", "''") & "::" & Replace(ThreadTypeValue, "'", "''") & "'"
                    MySql = MySql & " AND GroupID = 340"
                    tbl_AttributeData = Nothing
                    row_Attribute = Nothing
                    FillAttributeDataset(MySql, tbl_AttributeData)
                    For Each row_Attribute In tbl_AttributeData.Rows
                        AttributeValue = row_Attribute.Item("AttrValue").ToString()
                        If AttributeValue <> "" Then
                            ThreadTypeAnswer.Visible = True
                        End If
                    Next
                    ' Test 3
                    MySql = "SELECT AttrValue FROM Attributes WHERE "
                    MySql = MySql & "Attr1 = '" & Replace(LastSelectedSeries, "'", "''") & "::*All'"
                    MySql = MySql & " AND Attr2 = '" & Replace(LastSelectedDiameter, "'", "''") & "::" & Replace(LastSelectedLength, "'", "''") & "::" & Replace(LastSelectedHeadDriveTypes, "'", "''") & "::" & Replace(LastSelectedHeadShape, "'", "''") & "::" & Replace(ThreadTypeValue, "'", "''") & "'"
                    MySql = MySql & " AND GroupID = 340"
                    tbl_AttributeData = Nothing
                    row_Attribute = Nothing
                    FillAttributeDataset(MySql, tbl_AttributeData)
                    For Each row_Attribute In tbl_AttributeData.Rows
                        AttributeValue = row_Attribute.Item("AttrValue").ToString()
                        If (AttributeValue <> "") And (AttributeValue <> "0") Then
                            ThreadTypeAnswer.Visible = True
                        End If
                    Next
                    ' Test 4
                    MySql = "SELECT AttrValue FROM Attributes WHERE "
                    MySql = MySql & "Attr1 = '*All::*All'"
                    MySql = MySql & " AND Attr2 = '" & Replace(LastSelectedDiameter, "'", "''") & "::" & Replace(LastSelectedLength, "'", "''") & "::" & Replace(LastSelectedHeadDriveTypes, "'", "''") & "::" & Replace(LastSelectedHeadShape, "'", "''") & "::" & Replace(ThreadTypeValue, "'", "''") & "'"
                    MySql = MySql & " AND GroupID = 340"
                    tbl_AttributeData = Nothing
                    row_Attribute = Nothing
                    FillAttributeDataset(MySql, tbl_AttributeData)
                    For Each row_Attribute In tbl_AttributeData.Rows
                        AttributeValue = row_Attribute.Item("AttrValue").ToString()
                        If (AttributeValue <> "") And (AttributeValue <> "0") Then
                            ThreadTypeAnswer.Visible = True
                        End If
                    Next
                    ' End Test
                Next
            End If
            ' With thread type read, Attr2 is completely fixed for the material, screw color and
            ' part-number stages.
            LastSelectedThreadType = GetQuestionCurrentBackEndValue(SourceWindow, "Component Parts", "Thread Type", True, "")
            ' Material
            If Not Material Is Nothing Then
                ' Material answers are tried against every screw color answer, with Attr2 fixed
                ' and Attr1 in its four forms; 3 materials and 5 colors give 15 combinations and
                ' 60 queries.
                Material.Answers.HideAllAnswers()
                ' Material
                For Each ImperialAnswer As Answer In Material.Answers
                    ' A material answer becomes visible when any screw color paired with it has a
                    ' matching row; all four tests in this stage accept "0".
                    MaterialValue = ImperialAnswer.BackendName
                    ' Screw Color
                    For Each MetricAnswer As Answer In ScrewColor.Answers
                        ScrewColorValue = MetricAnswer.BackendName
                        ' Test 1
                        MySql = "SELECT AttrValue FROM Attributes WHERE "
                        MySql = MySql & "Attr1 = '" & Replace(LastSelectedSeries, "'", "''") & "::" & Replace(ComponentProduct, "'", "''") & "'"
                        MySql = MySql & " AND Attr2 = '" & Replace(LastSelectedDiameter, "'", "''") & "::" & Replace(LastSelectedLength, "'", "''") & "::" & Replace(LastSelectedHeadDriveTypes, "'", "''") & "::" & Replace(LastSelectedHeadShape, "'", "''") & "::" & Replace(LastSelectedThreadType, "'", "''") & "'"
                        ' Attr3 adds material and screw color joined by '::'; Steel and Black give
                        ' Attr3 = 'Steel::Black'.
                        MySql = MySql & " AND Attr3 = '" & Replace(MaterialValue, "'", "''") & "::" & Replace(ScrewColorValue, "'", "''") & "'"
                        MySql = MySql & " AND GroupID = 340"
                        tbl_AttributeData = Nothing
                        row_Attribute = Nothing
                        FillAttributeDataset(MySql, tbl_AttributeData)
                        For Each row_Attribute In tbl_AttributeData.Rows
                            AttributeValue = row_Attribute.Item("AttrValue").ToString()
                            If AttributeValue <> "" Then
                                ImperialAnswer.Visible = True
                            End If
                        Next
                        ' Test 2
                        MySql = "SELECT AttrValue FROM Attributes WHERE "
                        ' Attr1 as any series with the component product; Attr2 and Attr3 stay
                        ' exact.
                        MySql = MySql & "Attr1 = '*All::" & Replace(ComponentProduct, "'", "''") & "'"
                        MySql = MySql & " AND Attr2 = '" & Replace(LastSelectedDiameter, "'", "''") & "::" & Replace(LastSelectedLength, "'", "''") & "::" & Replace(LastSelectedHeadDriveTypes, "'", "''") & "::" & Replace(LastSelectedHeadShape, "'", "''") & "::" & Replace(LastSelectedThreadType, "'", "''") & "'"
                        MySql = MySql & " AND Attr3 = '" & Replace(MaterialValue, "'", "''") & "::" & Replace(ScrewColorValue, "'", "''") & "'"
                        MySql = MySql & " AND GroupID = 340"
                        tbl_AttributeData = Nothing
                        row_Attribute = Nothing
                        FillAttributeDataset(MySql, tbl_AttributeData)
                        For Each row_Attribute In tbl_AttributeData.Rows
                            AttributeValue = row_Attribute.Item("AttrValue").ToString()
                            If AttributeValue <> "" Then
                                ImperialAnswer.Visible = True
                            End If
                        Next
                        ' Test 3
                        MySql = "SELECT AttrValue FROM Attributes WHERE "
                        MySql = MySql & "Attr1 = '" & Replace(LastSelectedSeries, "'", "''") & "::*All'"
                        MySql = MySql & " AND Attr2 = '" & Replace(LastSelectedDiameter, "'", "''") & "::" & Replace(LastSelectedLength, "'", "''") & "::" & Replace(LastSelectedHeadDriveTypes, "'", "''") & "::" & Replace(LastSelectedHeadShape, "'", "''") & "::" & Replace(LastSelectedThreadType, "'", "''") & "'"
                        MySql = MySql & " AND Attr3 = '" & Replace(MaterialValue, "'", "''") & "::" & Replace(ScrewColorValue, "'", "''") & "'"
                        MySql = MySql & " AND GroupID = 340"
                        tbl_AttributeData = Nothing
                        row_Attribute = Nothing
                        FillAttributeDataset(MySql, tbl_AttributeData)
                        For Each row_Attribute In tbl_AttributeData.Rows
                            AttributeValue = row_Attribute.Item("AttrValue").ToString()
                            If AttributeValue <> "" Then
                                ImperialAnswer.Visible = True
                            End If
                        Next
                        ' Test 4
                        MySql = "SELECT AttrValue FROM Attributes WHERE "
                        ' Both Attr1 halves are wildcards, so only the fixed Attr2 and the Attr3
                        ' pairing decide this test.
                        MySql = MySql & "Attr1 = '*All::*All'"
                        MySql = MySql & " AND Attr2 = '" & Replace(LastSelectedDiameter, "'", "''") & "::" & Replace(LastSelectedLength, "'", "''") & "::" & Replace(LastSelectedHeadDriveTypes, "'", "''") & "::" & Replace(LastSelectedHeadShape, "'", "''") & "::" & Replace(LastSelectedThreadType, "'", "''") & "'"
                        MySql = MySql & " AND Attr3 = '" & Replace(MaterialValue, "'", "''") & "::" & Replace(ScrewColorValue, "'", "''") & "'"
                        MySql = MySql & " AND GroupID = 340"
                        tbl_AttributeData = Nothing
                        row_Attribute = Nothing
                        FillAttributeDataset(MySql, tbl_AttributeData)
                        For Each row_Attribute In tbl_AttributeData.Rows
                            AttributeValue = row_Attribute.Item("AttrValue").ToString()
                            If AttributeValue <> "" Then
                                ImperialAnswer.Visible = True
                            End If
                        Next
                        ' End Test
                    Next
                Next
            End If
            ' The current material is fixed in the first half of Attr3 for the screw color stage.
            LastSelectedMaterial = GetQuestionCurrentBackEndValue(SourceWindow, "Component Parts", "Material", True, "")
            ' ScrewColor
            If Not ScrewColor Is Nothing Then
                ' Each screw color answer is checked with four queries; besides the color itself
                ' only the Attr1 form varies.
                ScrewColor.Answers.HideAllAnswers()
                ' Screw Color
                For Each MetricAnswer As Answer In ScrewColor.Answers
                    ScrewColorValue = MetricAnswer.BackendName
                    ' Test 1
                    MySql = "SELECT AttrValue FROM Attributes WHERE "
                    MySql = MySql & "Attr1 = '" & Replace(LastSelectedSeries, "'", "''") & "::" & Replace(ComponentProduct, "'", "''") & "'"
                    MySql = MySql & " AND Attr2 = '" & Replace(LastSelectedDiameter, "'", "''") & "::" & Replace(LastSelectedLength, "'", "''") & "::" & Replace(LastSelectedHeadDriveTypes, "'", "''") & "::" & Replace(LastSelectedHeadShape, "'", "''") & "::" & Replace(LastSelectedThreadType, "'", "''") & "'"
                    ' Attr3 now pairs the current material with the color being tried, e.g.
                    ' 'Steel::Black'.
                    MySql = MySql & " AND Attr3 = '" & Replace(LastSelectedMaterial, "'", "''") & "::" & Replace(ScrewColorValue, "'", "''") & "'"
                    MySql = MySql & " AND GroupID = 340"
                    tbl_AttributeData = Nothing
                    row_Attribute = Nothing
                    FillAttributeDataset(MySql, tbl_AttributeData)
                    For Each row_Attribute In tbl_AttributeData.Rows
                        AttributeValue = row_Attribute.Item("AttrValue").ToString()
                        ' Only this first test rejects an AttrValue of "0"; tests 2, 3 and 4 of
                        ' this stage accept it.
                        If (AttributeValue <> "") And (AttributeValue <> "0") Then
                            MetricAnswer.Visible = True
                        End If
                    Next
                    ' Test 2
                    MySql = "SELECT AttrValue FROM Attributes WHERE "
                    ' Any series with the component product; "0" counts here.
                    MySql = MySql & "Attr1 = '*All::" & Replace(ComponentProduct, "'", "''") & "'"
                    MySql = MySql & " AND Attr2 = '" & Replace(LastSelectedDiameter, "'", "''") & "::" & Replace(LastSelectedLength, "'", "''") & "::" & Replace(LastSelectedHeadDriveTypes, "'", "''") & "::" & Replace(LastSelectedHeadShape, "'", "''") & "::" & Replace(LastSelectedThreadType, "'", "''") & "'"
                    MySql = MySql & " AND Attr3 = '" & Replace(LastSelectedMaterial, "'", "''") & "::" & Replace(ScrewColorValue, "'", "''") & "'"
                    MySql = MySql & " AND GroupID = 340"
                    tbl_AttributeData = Nothing
                    row_Attribute = Nothing
                    FillAttributeDataset(MySql, tbl_AttributeData)
                    For Each row_Attribute In tbl_AttributeData.Rows
                        AttributeValue = row_Attribute.Item("AttrValue").ToString()
                        If AttributeValue <> "" Then
                            MetricAnswer.Visible = True
                        End If
                    Next
                    ' Test 3
                    MySql = "SELECT AttrValue FROM Attributes WHERE "
                    MySql = MySql & "Attr1 = '" & Replace(LastSelectedSeries, "'", "''") & "::*All'"
                    MySql = MySql & " AND Attr2 = '" & Replace(LastSelectedDiameter, "'", "''") & "::" & Replace(LastSelectedLength, "'", "''") & "::" & Replace(LastSelectedHeadDriveTypes, "'", "''") & "::" & Replace(LastSelectedHeadShape, "'", "''") & "::" & Replace(LastSelectedThreadType, "'", "''") & "'"
                    MySql = MySql & " AND Attr3 = '" & Replace(LastSelectedMaterial, "'", "''") & "::" & Replace(ScrewColorValue, "'", "''") & "'"
                    MySql = MySql & " AND GroupID = 340"
                    tbl_AttributeData = Nothing
                    row_Attribute = Nothing
                    FillAttributeDataset(MySql, tbl_AttributeData)
                    For Each row_Attribute In tbl_AttributeData.Rows
                        AttributeValue = row_Attribute.Item("AttrValue").ToString()
                        If AttributeValue <> "" Then
                            MetricAnswer.Visible = True
                        End If
                    Next
                    ' Test 4
                    MySql = "SELECT AttrValue FROM Attributes WHERE "
                    ' Fully wildcarded Attr1; any non-empty value shows the color.
                    MySql = MySql & "Attr1 = '*All::*All'"
                    MySql = MySql & " AND Attr2 = '" & Replace(LastSelectedDiameter, "'", "''") & "::" & Replace(LastSelectedLength, "'", "''") & "::" & Replace(LastSelectedHeadDriveTypes, "'", "''") & "::" & Replace(LastSelectedHeadShape, "'", "''") & "::" & Replace(LastSelectedThreadType, "'", "''") & "'"
                    MySql = MySql & " AND Attr3 = '" & Replace(LastSelectedMaterial, "'", "''") & "::" & Replace(ScrewColorValue, "'", "''") & "'"
                    MySql = MySql & " AND GroupID = 340"
                    tbl_AttributeData = Nothing
                    row_Attribute = Nothing
                    FillAttributeDataset(MySql, tbl_AttributeData)
                    For Each row_Attribute In tbl_AttributeData.Rows
                        AttributeValue = row_Attribute.Item("AttrValue").ToString()
                        If AttributeValue <> "" Then
                            MetricAnswer.Visible = True
                        End If
                    Next
                Next
            End If
            ' PartNumber
            If Not PartNumber Is Nothing And Not BasePartNumber Is Nothing Then
                '   Diameter
                LastSelectedDiameter = GetQuestionCurrentBackEndValue(SourceWindow, "Component Parts", "Diameter", True, "")
                ' Diameter is read again just above and Material, Screw Color and Length here, so
                ' the lookup uses the window's selections as they stand after all filtering; head
                ' drive type, head shape and thread type keep the values read after their own
                ' stages.
                LastSelectedMaterial = GetQuestionCurrentBackEndValue(SourceWindow, "Component Parts", "Material", True, "")
                Dim LastSelectedScrewColor As String = GetQuestionCurrentBackEndValue(SourceWindow, "Component Parts", "Screw Color", True, "")
                LastSelectedLength = GetQuestionCurrentBackEndValue(SourceWindow, "Component Parts", "Length", True, "")
                ' Find Base Part Number
                Dim PartNumberValue As String = ""
                ' Both answer lists start hidden; the lines below re-show at most the looked-up
                ' part number and the fixed not-found answer, and nothing re-shows a
                ' BasePartNumber answer.
                PartNumber.Answers.HideAllAnswers()
                BasePartNumber.Answers.HideAllAnswers()
                ' These are the same three keys the queries above build as Attr1, Attr2 and Attr3,
                ' here joined without quote doubling; series S1 with product P gives 'S1::P'.
                Dim ProductValue As String = LastSelectedSeries & "::" & ComponentProduct
                Dim ConditionValue As String = LastSelectedDiameter & "::" & LastSelectedLength & "::" & LastSelectedHeadDriveTypes & "::" & LastSelectedHeadShape & "::" & LastSelectedThreadType
                Dim MaterialColor As String = LastSelectedMaterial & "::" & LastSelectedScrewColor
                ' PK_LookupAttribute receives the group as the string "340" and the three keys; an
                ' empty result is treated as not found and lets the next fallback run.
                PartNumberValue = PK_LookupAttribute(SourceScreen, "340", ProductValue, ConditionValue, MaterialColor)
                If PartNumberValue <> "" Then AnswersFound = True
                ' Fallbacks run in a fixed order: both halves wildcarded, then any series with
                ' this product, then this series with any product. Each runs only while
                ' PartNumberValue is still empty, so the first non-empty result is kept. The
                ' visibility tests above try '*All::*All' last instead.
                If PartNumberValue = "" Then
                    '   Re-lookup without the base to get the highlevel missing information
                    ProductValue = "*All::*All"
                    PartNumberValue = PK_LookupAttribute(SourceScreen, "340", ProductValue, ConditionValue, MaterialColor)
                    If PartNumberValue <> "" Then AnswersFound = True
                End If
                If PartNumberValue = "" Then
                    '   Re-lookup without the base to get the highlevel missing information
                    ProductValue = "*All::" & ComponentProduct
                    PartNumberValue = PK_LookupAttribute(SourceScreen, "340", ProductValue, ConditionValue, MaterialColor)
                    If PartNumberValue <> "" Then AnswersFound = True
                End If
                If PartNumberValue = "" Then
                    '   Re-lookup without the base to get the highlevel missing information
                    ProductValue = LastSelectedSeries & "::*All"
                    PartNumberValue = PK_LookupAttribute(SourceScreen, "340", ProductValue, ConditionValue, MaterialColor)
                    If PartNumberValue <> "" Then AnswersFound = True
                End If
                ' A result containing '::' is cut to its first segment: 'AB-100::X' splits into
                ' two tokens, UBound is 1 and the value becomes 'AB-100'. A value without '::', ""
                ' included, yields one token and is kept as it is.
                Dim tokens As String() = Split(PartNumberValue, "::")
                If UBound(tokens) > 0 Then
                    PartNumberValue = tokens(0)
                End If
                ' The Nothing check allows for no answer having this back-end key, for instance
                ' when every lookup came back empty.
                If Not PartNumber.Answers(PartNumberValue) Is Nothing Then PartNumber.Answers(PartNumberValue).Visible = True
                ' AnswersFound is True when any of the up to four lookups returned a non-empty
                ' value; otherwise the fixed not-found answer is shown. PartNumber itself is made
                ' visible in both branches.
                If AnswersFound = False Then
                    PartNumber.Answers("Part Not in Sharepoint - Contact Customer Service").Visible = True
                    PartNumber.Visible = True
                Else
                    PartNumber.Visible = True
                End If
            End If
            ' Cleanup (if necessary)
            ValidateCurrentQuestion(Series, Nothing)
            ' ValidateCurrentQuestion is called once for each of the eleven questions,
            ' BasePartNumber included, only after every visibility change above, so each call sees
            ' that question's final set of visible answers; none of these calls run when the
            ' window check at the top fails.
            ValidateCurrentQuestion(SubCategory, Nothing)
            ValidateCurrentQuestion(Diameter, Nothing)
            ValidateCurrentQuestion(Length, Nothing)
            ValidateCurrentQuestion(HeadDriveType, Nothing)
            ValidateCurrentQuestion(HeadShape, Nothing)
            ValidateCurrentQuestion(ThreadType, Nothing)
            ValidateCurrentQuestion(Material, Nothing)
            ValidateCurrentQuestion(ScrewColor, Nothing)
            ValidateCurrentQuestion(PartNumber, Nothing)
            ValidateCurrentQuestion(BasePartNumber, Nothing)
        End If
    End Sub
#End Region
End Class
