Partial Public Class WindowQuestionFiltering_Unit
    Inherits VSAPKLibrary


    ''' <summary>
    ''' Narrows the sealant questions in order: series, subcategory, type, colour, size, then part
    ''' number. Each later step reads the earlier answers from the window, not from the loops.
    ''' </summary>
    Private Sub FilterStandAloneComponentPartsSealants(ByVal SourceWindow As WeltaRia.AWindow, ByRef Series As Question, ByRef SubCategory As Question, ByRef Type As Question, ByRef Size As Question, ByRef Color As Question, ByRef PartNumber As Question)

        ' Any missing question among Series, SubCategory, Color, Type and Size ends the method
        ' before any visibility change. PartNumber is used further down without a check, so
        ' callers must supply it.
        If Series Is Nothing Then
            Exit Sub
        End If

        If SubCategory Is Nothing Then
            Exit Sub
        End If
        If Color Is Nothing Then
            Exit Sub
        End If
        If Type Is Nothing Then
            Exit Sub
        End If
        If Size Is Nothing Then
            Exit Sub
        End If

        Dim myAttributeDataRow As System.Data.DataRow
        Dim myAttributeDataTable As System.Data.DataTable
        Dim strSQL, strInnerTable, strInnerField, strInnerValue As String
        Dim CurrSeries As String = "-"
        Dim CurrPartNumber As String
        Dim CurrPartSeries As String
        Dim CurrPartSubCat As String
        Dim CurrBoxQty As String
        Dim CurrSize As String = "-"
        Dim CurrType As String
        Dim strControlNumber As String
        Dim TypeArray() As String
        Dim CurrHeight As String
        Dim CurrUOM As String
        Dim CurrColor As String = "-"

        Dim Result As Boolean = False
        Dim WindowType As Boolean
        'Looks up the Window Type by Window.Answer
        WindowType = CSSharedFunctions.CC_IsStandAloneComponentPartsSealants(SourceWindow)


        ' Everything below runs only for a stand-alone sealant window. For any other window, no
        ' question is changed.
        If WindowType = True Then
            Result = True

            If Result = True Then

                If WindowType = True Then
                    strControlNumber = "Sealants"
                    CurrSeries = "Sealants"
                    Series.Visible = True
                    SubCategory.Visible = True
                    Color.Visible = True
                    Type.Visible = True
                    Size.Visible = True


                End If
            End If

            Series.Visible = True
            ' All series answers are hidden first; the loops below only ever set Visible to True.
            ' Only answers with at least one matching row end up shown.
            Series.HideAllAnswers()
            myAttributeDataTable = Nothing
            myAttributeDataRow = Nothing
            ' A series answer stays visible if any subcategory answer gives a row under any of the
            ' four keys. Each pair runs four queries, so 3 series answers with 5 subcategory
            ' answers run 60 queries.
            For Each SeriesAnswer As Answer In Series.Answers
                'Filter the Series Answers
                'Filter by the attributes table
                CurrPartSeries = SeriesAnswer.BackendName
                For Each SubcategoryAnswer As Answer In SubCategory.Answers
                    'Filter the Answers based on them being present for the particular SubCategory.
                    CurrPartSubCat = SubcategoryAnswer.BackendName
                    'Show all the answers that are present in the attributes table
                    strSQL = "SELECT AttrValue FROM Attributes WHERE "

                    ' Attr1 is stored as Series::SubCat. Single quotes are doubled so a name like
                    ' O'Neil becomes O''Neil and stays inside the SQL string literal.
                    strSQL = strSQL & "Attr1 = '" & Replace(CurrPartSeries, "'", "''") & "::" & Replace(CurrPartSubCat, "'", "''") & "'"

                    strSQL = strSQL & " AND GroupID = 345"

                    FillAttributeDataset(strSQL, myAttributeDataTable)
                    For Each myAttributeDataRow In myAttributeDataTable.Rows
                        'Compare the values and show the answers
                        strInnerValue = myAttributeDataRow.Item("AttrValue").ToString
                        ' A row whose AttrValue is empty counts as no match. Only a non-empty
                        ' value shows the answer.
                        If strInnerValue <> "" Then
                            SeriesAnswer.Visible = True
                        End If
                    Next

                    '*All::*All
                    strSQL = "SELECT AttrValue FROM Attributes WHERE "
                    ' The wildcard keys are checked after the exact key. Any one match is enough,
                    ' so the order of these four blocks does not change visibility.
                    strSQL = strSQL & "Attr1 = '*All::*All'"
                    strSQL = strSQL & " AND GroupID = 345"
                    'Fill the attributes data set
                    myAttributeDataTable = Nothing
                    myAttributeDataRow = Nothing
                    FillAttributeDataset(strSQL, myAttributeDataTable)
                    For Each myAttributeDataRow In myAttributeDataTable.Rows
                        'Compare the values and show the answers
                        strInnerValue = myAttributeDataRow.Item("AttrValue").ToString
                        If strInnerValue <> "" Then
                            SeriesAnswer.Visible = True
                        End If
                    Next

                    ' red xxx::*All
                    'Show all the answers that are present in the attributes table
                    strSQL = "SELECT AttrValue FROM Attributes WHERE "
                    strSQL = strSQL & "Attr1 = '" & Replace(CurrPartSeries, "'", "''") & "::*All'"
                    strSQL = strSQL & " AND GroupID = 345"
                    'Fill the attributes data set
                    myAttributeDataTable = Nothing
                    myAttributeDataRow = Nothing
                    FillAttributeDataset(strSQL, myAttributeDataTable)
                    For Each myAttributeDataRow In myAttributeDataTable.Rows
                        'Compare the values and show the answers
                        strInnerValue = myAttributeDataRow.Item("AttrValue").ToString
                        If strInnerValue <> "" Then
                            SeriesAnswer.Visible = True
                        End If
                    Next

                    '*All::regular x fill
                    'Show all the answers that are present in the attributes table
                    strSQL = "SELECT AttrValue FROM Attributes WHERE "
                    strSQL = strSQL & "Attr1 = '*All::" & Replace(CurrPartSubCat, "'", "''") & "'"
                    strSQL = strSQL & " AND GroupID = 345"
                    'Fill the attributes data set
                    myAttributeDataTable = Nothing
                    myAttributeDataRow = Nothing
                    FillAttributeDataset(strSQL, myAttributeDataTable)
                    For Each myAttributeDataRow In myAttributeDataTable.Rows
                        'Compare the values and show the answers
                        strInnerValue = myAttributeDataRow.Item("AttrValue").ToString
                        If strInnerValue <> "" Then
                            SeriesAnswer.Visible = True
                        End If
                    Next

                Next
            Next

            'Hide all the All answers because the attributes table has them all showing
            Series.Answers("*All").Visible = False

            'Filter the Subcategory Question
            'Filter based on the Parts attributes table
            'The owner window will be the the CC Window as of now.
            CurrPartSeries = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Component Parts", "Component Series", True)
            'Filter them
            If SubCategory IsNot Nothing Then
                SubCategory.HideAllAnswers()
                ' From here on, the series is the one currently answered on the window, not each
                ' series answer. Subcategories are matched against that single series.
                For Each SubCategoryAnswer As Answer In SubCategory.Answers
                    'Filter based upon the attributes table.
                    CurrPartSubCat = SubCategoryAnswer.BackendName
                    'Show all the answers that are present in the attributes table
                    strSQL = "SELECT AttrValue FROM Attributes WHERE "

                    strSQL = strSQL & "Attr1 = '" & Replace(CurrPartSeries, "'", "''") & "::" & Replace(CurrPartSubCat, "'", "''") & "'"

                    strSQL = strSQL & " AND GroupID = 345"
                    'Fill the attributes data set
                    FillAttributeDataset(strSQL, myAttributeDataTable)
                    For Each myAttributeDataRow In myAttributeDataTable.Rows
                        'Compare the values and show the answers
                        strInnerValue = myAttributeDataRow.Item("AttrValue").ToString
                        If strInnerValue <> "" Then
                            SubCategoryAnswer.Visible = True
                        End If
                    Next

                    '*All::*All
                    strSQL = "SELECT AttrValue FROM Attributes WHERE "
                    strSQL = strSQL & "Attr1 = '*All::*All'"
                    strSQL = strSQL & " AND GroupID = 345"
                    'Fill the attributes data set
                    myAttributeDataTable = Nothing
                    myAttributeDataRow = Nothing
                    FillAttributeDataset(strSQL, myAttributeDataTable)
                    For Each myAttributeDataRow In myAttributeDataTable.Rows
                        'Compare the values and show the answers
                        strInnerValue = myAttributeDataRow.Item("AttrValue").ToString
                        If strInnerValue <> "" Then
                            SubCategoryAnswer.Visible = True
                        End If
                    Next

                    ' red xxx::*All
                    'Show all the answers that are present in the attributes table
                    strSQL = "SELECT AttrValue FROM Attributes WHERE "
                    strSQL = strSQL & "Attr1 = '" & Replace(CurrPartSeries, "'", "''") & "::*All'"
                    strSQL = strSQL & " AND GroupID = 345"
                    'Fill the attributes data set
                    myAttributeDataTable = Nothing
                    myAttributeDataRow = Nothing
                    FillAttributeDataset(strSQL, myAttributeDataTable)
                    For Each myAttributeDataRow In myAttributeDataTable.Rows
                        'Compare the values and show the answers
                        strInnerValue = myAttributeDataRow.Item("AttrValue").ToString
                        If strInnerValue <> "" Then
                            SubCategoryAnswer.Visible = True
                        End If
                    Next

                    '*All::regular x fill
                    'Show all the answers that are present in the attributes table
                    strSQL = "SELECT AttrValue FROM Attributes WHERE "
                    strSQL = strSQL & "Attr1 = '*All::" & Replace(CurrPartSubCat, "'", "''") & "'"
                    strSQL = strSQL & " AND GroupID = 345"
                    'Fill the attributes data set
                    myAttributeDataTable = Nothing
                    myAttributeDataRow = Nothing
                    FillAttributeDataset(strSQL, myAttributeDataTable)
                    For Each myAttributeDataRow In myAttributeDataTable.Rows
                        'Compare the values and show the answers
                        strInnerValue = myAttributeDataRow.Item("AttrValue").ToString
                        If strInnerValue <> "" Then
                            SubCategoryAnswer.Visible = True
                        End If
                    Next
                Next

                ' The subcategory "*All" answer can match its own key in the loop above, so it is
                ' hidden after every answer has been checked.
                SubCategory.Answers("*All").Visible = False
            End If

            'Fill the Type Question
            CurrPartSubCat = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Component Parts", "Component Product", True)
            'Box Quantity
            CurrBoxQty = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Component Parts", "Box Quantity", True)
            'Unit of Measure
            CurrUOM = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Component Parts", "Unit of Measure", True)
            CurrHeight = "-"
            'Types
            Dim myWindow As Window = SourceWindow
            ' CurrType1, CurrType2 and CurrType3 record whether any Type, Color or PartNumber
            ' match was found. Each stays False only when nothing matched, and that shows the
            ' contact-customer-service answer.
            Dim CurrType1 As Boolean = False
            Dim CurrType2 As Boolean = False
            Dim CurrType3 As Boolean = False
            'Filter the Type Question
            'Filter based on the Attributes table
            If Type IsNot Nothing Then
                ' Type answers are hidden first, so only types with a matching row for the current
                ' Series::SubCat are offered.
                Type.Answers.HideAllAnswers()
                ' Each type is checked under the exact key, *All::SubCat and *All::*All, with
                ' Attr2 holding the type backend name.
                For Each TypeAnswer As Answer In Type.Answers
                    'Compare 
                    CurrType = TypeAnswer.BackendName
                    'Type::UOM::BoxQty - if uom=Each, boxquantiy="0"
                    If CurrUOM = "Each" Then
                        ' When the unit of measure is "Each", box quantity is treated as "0". A
                        ' window with UOM "Each" and box quantity "12" therefore builds keys with
                        ' "0".
                        CurrBoxQty = "0"
                    End If
                    'Show all the answers that are present in the attributes table
                    strSQL = "SELECT AttrValue FROM Attributes WHERE "
                    strSQL = strSQL & "Attr1 = '" & Replace(CurrPartSeries, "'", "''") & "::" & Replace(CurrPartSubCat, "'", "''") & "'"
                    strSQL = strSQL & " AND Attr2 = '" & Replace(CurrType, "'", "''") & "'"
                    strSQL = strSQL & " AND GroupID = 345"
                    'Fill the attributes data set
                    myAttributeDataTable = Nothing
                    myAttributeDataRow = Nothing
                    FillAttributeDataset(strSQL, myAttributeDataTable)
                    For Each myAttributeDataRow In myAttributeDataTable.Rows
                        'Compare the values and show the answers
                        strInnerValue = myAttributeDataRow.Item("AttrValue").ToString
                        If strInnerValue <> "" Then
                            CurrType1 = True
                            TypeAnswer.Visible = True
                        End If
                    Next

                    '*All::Regular x fill
                    'Show all the answers that are present in the attributes table
                    strSQL = "SELECT AttrValue FROM Attributes WHERE "
                    strSQL = strSQL & "Attr1 = '*All::" & Replace(CurrPartSubCat, "'", "''") & "'"
                    strSQL = strSQL & " AND Attr2 = '" & Replace(CurrType, "'", "''") & "'"
                    strSQL = strSQL & " AND GroupID = 345"
                    'Fill the attributes data set
                    myAttributeDataTable = Nothing
                    myAttributeDataRow = Nothing
                    FillAttributeDataset(strSQL, myAttributeDataTable)
                    For Each myAttributeDataRow In myAttributeDataTable.Rows
                        'Compare the values and show the answers
                        strInnerValue = myAttributeDataRow.Item("AttrValue").ToString
                        If strInnerValue <> "" Then
                            CurrType1 = True
                            TypeAnswer.Visible = True
                        End If
                    Next

                    'Show all the answers that are present in the attributes table
                    '*All::*All                    
                    strSQL = "SELECT AttrValue FROM Attributes WHERE "
                    strSQL = strSQL & "Attr1 = '*All::*All'"
                    strSQL = strSQL & " AND Attr2 = '" & Replace(CurrType, "'", "''") & "'"
                    strSQL = strSQL & " AND GroupID = 345"
                    'Fill the attributes data set
                    myAttributeDataTable = Nothing
                    myAttributeDataRow = Nothing
                    FillAttributeDataset(strSQL, myAttributeDataTable)
                    For Each myAttributeDataRow In myAttributeDataTable.Rows
                        'Compare the values and show the answers                        
                        strInnerValue = myAttributeDataRow.Item("AttrValue").ToString
                        If strInnerValue <> "" Then
                            CurrType1 = True
                            TypeAnswer.Visible = True
                        End If
                    Next


                Next
                If CurrType1 = False Then

                    ' The answer key must match the answer's name in the question exactly. It is
                    ' shown only when no type answer matched any key.
                    Type.Answers("Part Not in Sharepoint - Contact Customer Service").Visible = True
                End If
            End If

            'Part Type
            CurrType = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Component Parts", "Type", True)
            'Part Number
            CurrPartNumber = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Component Parts", "Part Number", True)
            'Filter The Color Question
            If Color IsNot Nothing Then
                ' Colour answers are hidden first, so only colours with a row for the current
                ' series, subcategory and type stay visible.
                Color.Answers.HideAllAnswers()
                For Each ColorAnswer As Answer In Color.Answers
                    CurrColor = ColorAnswer.BackendName
                    ' UOM is set to "Each" for every colour answer, so the box quantity below is
                    ' always "0". Every Color key here therefore ends in "::Each::0", whatever
                    ' Unit of Measure the window holds.
                    CurrUOM = "Each"
                    If CurrUOM = "Each" Then
                        CurrBoxQty = "0"
                    End If
                    'GroupID = 345
                    'Item Color:== xxx::UOM::Box Qty
                    'xxx - is the part subcategory
                    'UOM - is the Part unit of meaure
                    'Box Qty - is the Part Box quantity    
                    'Show all the answers that are present in the attributes table
                    strSQL = "SELECT AttrValue FROM Attributes WHERE "
                    strSQL = strSQL & "Attr1 = '" & Replace(CurrPartSeries, "'", "''") & "::" & Replace(CurrPartSubCat, "'", "''") & "'"

                    strSQL = strSQL & " AND Attr2 = '" & Replace(CurrType, "'", "''") & "'"

                    ' Attr3 for colours is Color::UOM::BoxQty, for example "White::Each::0". Each
                    ' part is quote-escaped on its own before joining.
                    strSQL = strSQL & " AND Attr3 = '" & Replace(CurrColor, "'", "''") & "::" & Replace(CurrUOM, "'", "''") & "::" & Replace(CurrBoxQty, "'", "''") & "'"

                    strSQL = strSQL & " AND GroupID = 345"
                    'Fill the attributes data set
                    myAttributeDataTable = Nothing
                    myAttributeDataRow = Nothing
                    FillAttributeDataset(strSQL, myAttributeDataTable)
                    For Each myAttributeDataRow In myAttributeDataTable.Rows
                        'Compare the values and show the answers
                        strInnerValue = myAttributeDataRow.Item("AttrValue").ToString
                        If strInnerValue <> "" Then
                            'Display answers from Displayed Passed
                            CurrType2 = True
                            ColorAnswer.Visible = True
                        End If
                    Next

                    '*All::regular x fill
                    'Show all the answers that are present in the attributes table
                    strSQL = "SELECT AttrValue FROM Attributes WHERE "
                    strSQL = strSQL & "Attr1 = '*All::" & Replace(CurrPartSubCat, "'", "''") & "'"

                    strSQL = strSQL & " AND Attr2 = '" & Replace(CurrType, "'", "''") & "'"

                    strSQL = strSQL & " AND Attr3 = '" & Replace(CurrColor, "'", "''") & "::" & Replace(CurrUOM, "'", "''") & "::" & Replace(CurrBoxQty, "'", "''") & "'"

                    strSQL = strSQL & " AND GroupID = 345"
                    'Fill the attributes data set
                    myAttributeDataTable = Nothing
                    myAttributeDataRow = Nothing
                    FillAttributeDataset(strSQL, myAttributeDataTable)
                    For Each myAttributeDataRow In myAttributeDataTable.Rows
                        'Compare the values and show the answers
                        'Compare the values and show the answers
                        strInnerValue = myAttributeDataRow.Item("AttrValue").ToString
                        If strInnerValue <> "" Then
                            'Display answers from Displayed Passed
                            CurrType2 = True
                            ColorAnswer.Visible = True
                        End If
                    Next


                    '*All::*All
                    'Show all the answers that are present in the attributes table
                    strSQL = "SELECT AttrValue FROM Attributes WHERE "
                    strSQL = strSQL & "Attr1 = '*All::*All'"
                    strSQL = strSQL & " AND Attr2 = '" & Replace(CurrType, "'", "''") & "'"
                    strSQL = strSQL & " AND Attr3 = '" & Replace(CurrColor, "'", "''") & "::" & Replace(CurrUOM, "'", "''") & "::" & Replace(CurrBoxQty, "'", "''") & "'"
                    strSQL = strSQL & " AND GroupID = 345"
                    'Fill the attributes data set
                    myAttributeDataTable = Nothing
                    myAttributeDataRow = Nothing
                    FillAttributeDataset(strSQL, myAttributeDataTable)
                    For Each myAttributeDataRow In myAttributeDataTable.Rows
                        'Compare the values and show the answers
                        'Compare the values and show the answers
                        strInnerValue = myAttributeDataRow.Item("AttrValue").ToString
                        If strInnerValue <> "" Then
                            'Display answers from Displayed Passed
                            CurrType2 = True
                            ColorAnswer.Visible = True
                        End If
                    Next

                Next

                'This code shows the not found answer to the user
                If CurrType2 = False Then
                    ' Shown only when no colour answer matched under any of the three keys.
                    Color.Answers("Part Not in Sharepoint - Contact Customer Service").Visible = True
                End If
            End If

            'Filter the Size Question
            'Filter by Attributes
            CurrColor = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Component Parts", "Color", True)
            If Size IsNot Nothing Then
                ' Size answers are hidden first. The loops below only set Visible to True.
                Size.Answers.HideAllAnswers()
                For Each SizeAnswer As Answer In Size.Answers
                    CurrSize = SizeAnswer.BackendName
                        'Attr3:== color::size
                        'Show all the answers that are present in the attributes table
                        strSQL = "SELECT AttrValue FROM Attributes WHERE "
                        strSQL = strSQL & "Attr1 = '" & Replace(CurrPartSeries, "'", "''") & "::" & Replace(CurrPartSubCat, "'", "''") & "'"
                        strSQL = strSQL & " AND Attr2 = '" & Replace(CurrType, "'", "''") & "'"

                        ' Attr3 for sizes is Color::Size. The colour comes from the window's
                        ' current Color answer, read just above, not from the colour loop.
                        strSQL = strSQL & " AND Attr3 = '" & Replace(CurrColor, "'", "''") & "::" & Replace(CurrSize, "'", "''") & "'"

                        strSQL = strSQL & " AND GroupID = 345"
                        'Fill the attributes data set
                        myAttributeDataTable = Nothing
                        myAttributeDataRow = Nothing
                        FillAttributeDataset(strSQL, myAttributeDataTable)
                        For Each myAttributeDataRow In myAttributeDataTable.Rows
                            strInnerValue = myAttributeDataRow.Item("AttrValue").ToString
                            If strInnerValue <> "" Then
                                SizeAnswer.Visible = True
                            End If
                        Next

                        '*All::xxx
                        'Show all the answers that are present in the attributes table
                        strSQL = "SELECT AttrValue FROM Attributes WHERE "
                        strSQL = strSQL & "Attr1 = '*All::" & Replace(CurrPartSubCat, "'", "''") & "'"
                        strSQL = strSQL & " AND Attr2 = '" & Replace(CurrType, "'", "''") & "'"

                        strSQL = strSQL & " AND Attr3 = '" & Replace(CurrColor, "'", "''") & "::" & Replace(CurrSize, "'", "''") & "'"

                        strSQL = strSQL & " AND GroupID = 345"
                        'Fill the attributes data set
                        myAttributeDataTable = Nothing
                        myAttributeDataRow = Nothing
                        FillAttributeDataset(strSQL, myAttributeDataTable)
                        For Each myAttributeDataRow In myAttributeDataTable.Rows
                            strInnerValue = myAttributeDataRow.Item("AttrValue").ToString
                            If strInnerValue <> "" Then
                                SizeAnswer.Visible = True
                            End If
                        Next


                        'xxx::*All
                        'Show all the answers that are present in the attributes table
                        strSQL = "SELECT AttrValue FROM Attributes WHERE "
                        strSQL = strSQL & "Attr1 = '" & Replace(CurrPartSeries, "'", "''") & "::*All'"
                        strSQL = strSQL & " AND Attr2 = '" & Replace(CurrType, "'", "''") & "'"

                        strSQL = strSQL & " AND Attr3 = '" & Replace(CurrColor, "'", "''") & "::" & Replace(CurrSize, "'", "''") & "'"

                        strSQL = strSQL & " AND GroupID = 345"
                        'Fill the attributes data set
                        myAttributeDataTable = Nothing
                        myAttributeDataRow = Nothing
                        FillAttributeDataset(strSQL, myAttributeDataTable)
                        For Each myAttributeDataRow In myAttributeDataTable.Rows
                            strInnerValue = myAttributeDataRow.Item("AttrValue").ToString
                            If strInnerValue <> "" Then
                                SizeAnswer.Visible = True
                            End If
                        Next

                        '*All::*All
                        'Show all the answers that are present in the attributes table
                        strSQL = "SELECT AttrValue FROM Attributes WHERE "
                        strSQL = strSQL & "Attr1 = '*All::*All'"
                        strSQL = strSQL & " AND Attr2 = '" & Replace(CurrType, "'", "''") & "'"
                        strSQL = strSQL & " AND Attr3 = '" & Replace(CurrColor, "'", "''") & "::" & Replace(CurrSize, "'", "''") & "'"
                        strSQL = strSQL & " AND GroupID = 345"
                        'Fill the attributes data set
                        myAttributeDataTable = Nothing
                        myAttributeDataRow = Nothing
                        FillAttributeDataset(strSQL, myAttributeDataTable)
                        For Each myAttributeDataRow In myAttributeDataTable.Rows
                            strInnerValue = myAttributeDataRow.Item("AttrValue").ToString
                            If strInnerValue <> "" Then
                                SizeAnswer.Visible = True
                            End If
                        Next
                Next
            End If

            'Filter the PartNumber Question
            'Color
            CurrColor = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Component Parts", "Color", True)
            'Unit of measure
            CurrUOM = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Component Parts", "Unit of Measure", True)
            'Box Quantity - is the Part Box quantity    
            CurrBoxQty = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Component Parts", "Box Quantity", True)

            'PartNumber
            PartNumber.Answers.HideAllAnswers()
            ' An empty box quantity becomes "0" so the value key ends in "::0". For example,
            ' "White::Box::" becomes "White::Box::0", matching how box quantity is written in the
            ' Color keys.
            If CurrBoxQty = "" Then
                CurrBoxQty = "0"
            End If

            'Get the Series
            strInnerField = CurrPartSeries & "::" & CurrPartSubCat
            strInnerTable = CurrType

            strInnerValue = CurrColor & "::" & CurrUOM & "::" & CurrBoxQty

            ' The part number comes from group "338". Attr1 is Series::SubCat, Attr2 is the type,
            ' and the value is Color::UOM::BoxQty. An empty string means no match and moves on to
            ' the next wildcard key.
            CurrPartNumber = CommonConstants.PK_LookupAttribute(myWindow, "338", strInnerField, strInnerTable, strInnerValue)
            If CurrPartNumber <> "" Then
                CurrType3 = True
            End If

            ' The fallback keys are tried in a fixed order: exact Series::SubCat, then *All::*All,
            ' then *All::SubCat, then Series::*All. The first non-empty result wins, so reordering
            ' these blocks changes which part number is picked when several keys match.
            If CurrPartNumber = "" Then
                'Look for Part with Commodity == All
                strInnerField = "*All::*All"
                CurrPartNumber = CommonConstants.PK_LookupAttribute(myWindow, "338", strInnerField, strInnerTable, strInnerValue)
                If CurrPartNumber <> "" Then
                    CurrType3 = True
                End If
            End If

            If CurrPartNumber = "" Then
                'Look for Part with Commodity == All
                strInnerField = "*All::" & CurrPartSubCat
                CurrPartNumber = CommonConstants.PK_LookupAttribute(myWindow, "338", strInnerField, strInnerTable, strInnerValue)
                If CurrPartNumber <> "" Then
                    CurrType3 = True
                End If
            End If

            If CurrPartNumber = "" Then
                'Look for Part with Commodity == All
                strInnerField = CurrPartSeries & "::*All"
                CurrPartNumber = CommonConstants.PK_LookupAttribute(myWindow, "338", strInnerField, strInnerTable, strInnerValue)
                If CurrPartNumber <> "" Then
                    CurrType3 = True
                End If
            End If
            'Catch the error message returned by the LookupAttribute Message
            TypeArray = Split(CurrPartNumber, "::")
            If UBound(TypeArray) > 0 Then
                CurrPartNumber = TypeArray(0)
            End If
            ' Visibility is set only when the answers collection gives an answer for that part
            ' number key.
            If PartNumber.Answers.Item(CurrPartNumber) IsNot Nothing Then
                PartNumber.Answers.Item(CurrPartNumber).Visible = True
            End If

            ' The contact-customer-service answer and the PartNumber question's visibility depend
            ' only on whether a lookup returned a non-empty value. They do not depend on whether
            ' that part number exists among the answers.
            If CurrType3 = False Then
                PartNumber.Answers("Part Not in Sharepoint - Contact Customer Service").Visible = True
            Else
                PartNumber.Visible = True
            End If

            ' Validation runs after every question's visibility is final, so each check sees the
            ' filtered answer set.
            Me.ValidateCurrentQuestion(Series, Nothing)
            Me.ValidateCurrentQuestion(SubCategory, Nothing)
            Me.ValidateCurrentQuestion(Type, Nothing)
            Me.ValidateCurrentQuestion(Color, Nothing)
            Me.ValidateCurrentQuestion(Size, Nothing)
            Me.ValidateCurrentQuestion(PartNumber, Nothing)
        End If


    End Sub

End Class
