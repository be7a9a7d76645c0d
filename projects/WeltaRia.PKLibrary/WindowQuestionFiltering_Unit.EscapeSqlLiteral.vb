Imports System.Data.OleDb
Imports ZALDETIA.DataObjects
Imports ZALDETIA.DataBaseObjects
Imports ZALDETIA.DatabaseObjectsExtensions
Imports ZALDETIA.ProjectsPlugin
Imports WeltaRia
Imports ZALDETIA.LanguageRuntime
Imports ZALDETIA.BusinessObjectsProxy
Imports ZALDETIA.Services
Imports ZALDETIA.ActionPlugin
Imports ZALDETIA.BaseClasses.Serialization

Partial Public Class WindowQuestionFiltering_Unit : Inherits WeltaRia.VSAPKLibrary

#Region "Component Parts"

    ''' <summary>
    ''' Doubles each single quote so the value can sit inside a '...' SQL literal; for example It's
    ''' becomes It''s. Nothing is returned unchanged, and the &amp; operator then treats it as empty
    ''' text.
    ''' </summary>
    Private Shared Function EscapeSqlLiteral(ByVal value As String) As String
        If value Is Nothing Then
            Return value
        End If
        Return value.Replace("'", "''")
    End Function

    ''' <summary>
    ''' Filters the Component Parts questions for a stand-alone silicone part and looks up the
    ''' matching part number. Every query reads the Attributes table for GroupID 338. There Attr1 is
    ''' a "first::second" key, Attr2 a type, and Attr3 "color::unit::quantity", and *All in a key
    ''' acts as a wildcard. Questions are filtered in a fixed order: series, subcategory, type,
    ''' color, unit of measure, box quantity, then part number. Each step uses the current answers
    ''' of the questions before it.
    ''' </summary>
    Private Sub FilterStandAloneComponentPartsSilicone(ByVal SourceWindow As AWindow, ByRef Series As Question, ByRef SubCategory As Question,
                                                       ByRef Type As Question, ByRef PartNumber As Question, ByRef Color As Question,
                                                       ByRef UnitofMeasure As Question, ByRef BoxQuantity As Question)

        ' Any missing question ends the method with nothing changed. PartNumber has no such check
        ' and is used unconditionally further down, so callers must always pass it.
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
        If UnitofMeasure Is Nothing Then
            Exit Sub
        End If
        If BoxQuantity Is Nothing Then
            Exit Sub
        End If

        'Declare Local Variables
        Dim blnPartFound As Boolean
        Dim blnSeriesCheck As Boolean
        Dim blnIsSilicone As Boolean
        Dim blnTypeCheck As Boolean
        Dim blnColorCheck As Boolean
        Dim blnBoxQuantityFound As Boolean
        Dim rowAnswers As DataRow
        Dim datAnswers As DataTable
        Dim wndSourceWindow As Window
        Dim strColor As String
        Dim strTempColor As String = "-"

        Dim strSeries As String
        Dim strSubCategory As String
        Dim strBoxQuantity As String
        Dim strUnitOfMeasure As String
        Dim strTempUOM As String = "-"

        Dim strType As String
        Dim strTempType As String = "-"
        Dim strLookupType As String = "-"

        Dim strTempSubCategory As String = "-"
        Dim strTempSeries As String = "-"
        Dim strTempBoxQuantity As String = "-"
        Dim strPartNumber As String
        Dim strKey As String
        Dim strAttrValue As String = "-"
        Dim strLookupKey As String
        Dim strAttributeValue As String
        Dim strtemp() As String
        Dim strTempAttrValue As String

        blnSeriesCheck = False

        'Check to make sure if filtering related to these questions is needed
        blnIsSilicone = CSSharedFunctions.CC_IsStandAloneComponentPartsSilicone(SourceWindow)
        ' Nothing is filtered or reset unless the window is a stand-alone silicone component part.
        ' For any other window the questions are left as they are.
        If blnIsSilicone = True Then
            blnSeriesCheck = True

            If blnSeriesCheck = True Then
                'store the question answer as a different value
                If blnIsSilicone = True Then
                    strTempType = "Silicone"
                    strTempColor = "Silicone"
                    ' These questions are made visible whenever the method proceeds. Box Quantity
                    ' and Part Number get their visibility from the filters below.
                    Series.Visible = True
                    SubCategory.Visible = True
                    Color.Visible = True
                    Type.Visible = True
                    UnitofMeasure.Visible = True
                End If

            End If

            Series.Visible = True
            ' All answers are hidden first because the checks below only ever set Visible to True.
            ' An answer stays hidden unless some row matches it.
            Series.HideAllAnswers()

            datAnswers = Nothing
            rowAnswers = Nothing

            'Capture contents of Component Parts Series answers
            For Each ans As Answer In Series.Answers
                strTempSeries = ans.BackendName

                'Step through each subcategory answer
                For Each oSubCategoryAnswer As Answer In SubCategory.Answers
                    strTempSubCategory = oSubCategoryAnswer.BackendName

                    strLookupKey = "SELECT AttrValue FROM Attributes WHERE "
                    ' Attr1 joins two backend names with "::"; for example S1 and Sub2 give
                    ' 'S1::Sub2'. Either half may be the wildcard *All, which the following
                    ' queries try in turn. Each half passes through EscapeSqlLiteral so a quote
                    ' inside a name stays within the SQL literal.
                    strLookupKey = strLookupKey & "Attr1 = '" & EscapeSqlLiteral(strTempSeries) & "::" & EscapeSqlLiteral(strTempSubCategory) & "'"
                    '   pull the GroupID from the questions attribute set, we are creating the questions, so we should really know what its set is.
                    strLookupKey = strLookupKey & " AND GroupID = 338"
                    '  Pull all the Attribute table (attributes that belong to a Answer or Question)
                    '  Most will pass the strLookupKey, Column Header, ref to the attribute table.
                    FillAttributeDataset(strLookupKey, datAnswers)

                    'For each row in the datAnswers attributes table...
                    For Each rowAnswers In datAnswers.Rows
                        'Convert the row #1 for whatever column was specified in the strLookupKey to string
                        strTempAttrValue = rowAnswers("AttrValue").ToString

                        'The overall answer is not blank, wasn't actually empty in the source
                        If Not strTempAttrValue = "" Then
                            ' Visibility is only ever switched on in these checks. A row whose
                            ' AttrValue is empty does not count as a match, and neither does
                            ' DBNull, which ToString turns into "".
                            ans.Visible = True
                        End If

                    Next

                    ' The *All::*All key does not depend on the series or subcategory being
                    ' tested. One non-empty row under it makes every series answer visible. The
                    ' same query runs again for every series and subcategory pair.
                    strLookupKey = "SELECT AttrValue FROM Attributes WHERE "
                    strLookupKey = strLookupKey & "Attr1 = '*All::*All'"
                    '   pull the GroupID from the questions attribute set, we are creating the questions, so we should really know what its set is.
                    strLookupKey = strLookupKey & " AND GroupID = 338"
                    datAnswers = Nothing
                    rowAnswers = Nothing
                    '  Pull all the Attribute table (attributes that belong to a Answer or Question)
                    '  Most will pass the strLookupKey, Column Header, ref to the attribute table.
                    FillAttributeDataset(strLookupKey, datAnswers)

                    'For each row in the datAnswers attributes table...
                    For Each rowAnswers In datAnswers.Rows
                        'Convert the row #1 for whatever column was specified in the strLookupKey to string
                        strTempAttrValue = rowAnswers("AttrValue").ToString

                        'The overall answer is not blank, wasn't actually empty in the source
                        If Not strTempAttrValue = "" Then
                            ans.Visible = True
                        End If

                    Next

                    strLookupKey = "SELECT AttrValue FROM Attributes WHERE "
                    strLookupKey = strLookupKey & "Attr1 = '" & EscapeSqlLiteral(strTempSeries) & "::*All'"
                    '   pull the GroupID from the questions attribute set, we are creating the questions, so we should really know what its set is.
                    strLookupKey = strLookupKey & " AND GroupID = 338"
                    datAnswers = Nothing
                    rowAnswers = Nothing
                    '  Pull all the Attribute table (attributes that belong to a Answer or Question)
                    '  Most will pass the strLookupKey, Column Header, ref to the attribute table.
                    FillAttributeDataset(strLookupKey, datAnswers)

                    'For each row in the datAnswers attributes table...
                    For Each rowAnswers In datAnswers.Rows
                        'Convert the row #1 for whatever column was specified in the strLookupKey to string
                        strTempAttrValue = rowAnswers("AttrValue").ToString

                        'The overall answer is not blank, wasn't actually empty in the source
                        If Not strTempAttrValue = "" Then
                            ans.Visible = True
                        End If

                    Next

                    strLookupKey = "SELECT AttrValue FROM Attributes WHERE "
                    strLookupKey = strLookupKey & "Attr1 = '*All::" & EscapeSqlLiteral(strTempSubCategory) & "'"
                    '   pull the GroupID from the questions attribute set, we are creating the questions, so we should really know what its set is.
                    strLookupKey = strLookupKey & " AND GroupID = 338"
                    datAnswers = Nothing
                    rowAnswers = Nothing
                    '  Pull all the Attribute table (attributes that belong to a Answer or Question)
                    '  Most will pass the strLookupKey, Column Header, ref to the attribute table.
                    FillAttributeDataset(strLookupKey, datAnswers)

                    'For each row in the datAnswers attributes table...
                    For Each rowAnswers In datAnswers.Rows
                        'Convert the row #1 for whatever column was specified in the strLookupKey to string
                        strTempAttrValue = rowAnswers("AttrValue").ToString

                        'The overall answer is not blank, wasn't actually empty in the source
                        If Not strTempAttrValue = "" Then
                            ans.Visible = True
                        End If

                    Next
                Next
            Next

            ' *All is a wildcard used in attribute keys, not a choice for the user. It is hidden
            ' after the loop because the loop may have shown it. Series must have an answer under
            ' the key *All for this line.
            Series.Answers("*All").Visible = False


            ' strSubCategory holds the current answer of the "Component Series" question.
            ' strSeries, read below, holds the "Component Product" answer. From here on they form
            ' the Attr1 key as strSubCategory::strSeries.
            strSubCategory = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Component Parts", "Component Series", True, "")


            'Capture contents of Component Parts SubCategory answers
            If SubCategory IsNot Nothing Then
                SubCategory.HideAllAnswers()
                For Each ans As Answer In SubCategory.Answers
                    strTempSubCategory = ans.BackendName

                    '    pass the question name they are stored the attribute table, then the attribute column that should be checks(look up all the values that exist for that column), then the value that should exist in column two, then the value that should exist in column three.
                    strLookupKey = "SELECT AttrValue FROM Attributes WHERE "
                    strLookupKey = strLookupKey & "Attr1 = '" & EscapeSqlLiteral(strSubCategory) & "::" & EscapeSqlLiteral(strTempSubCategory) & "'"
                    '   pull the GroupID from the questions attribute set, we are creating the questions, so we should really know what its set is.
                    strLookupKey = strLookupKey & " AND GroupID = 338"
                    '  Pull all the Attribute table (attributes that belong to a Answer or Question)
                    '  Most will pass the strLookupKey, Column Header, ref to the attribute table.
                    FillAttributeDataset(strLookupKey, datAnswers)

                    'For each row in the datAnswers attributes table...
                    For Each rowAnswers In datAnswers.Rows
                        'Convert the row #1 for whatever column was specified in the strLookupKey to string
                        strAttributeValue = rowAnswers("AttrValue").ToString

                        'The overall answer is not blank, wasn't actually empty in the source
                        If Not strAttributeValue = "" Then
                            ans.Visible = True
                        End If
                    Next

                    '    pass the question name they are stored the attribute table, then the attribute column that should be checks(look up all the values that exist for that column), then the value that should exist in column two, then the value that should exist in column three.
                    strLookupKey = "SELECT AttrValue FROM Attributes WHERE "
                    ' As for Series, a non-empty *All::*All row makes every subcategory answer
                    ' visible, whatever series is selected.
                    strLookupKey = strLookupKey & "Attr1 = '*All::*All'"
                    '   pull the GroupID from the questions attribute set, we are creating the questions, so we should really know what its set is.
                    strLookupKey = strLookupKey & " AND GroupID = 338"
                    datAnswers = Nothing
                    rowAnswers = Nothing
                    '  Pull all the Attribute table (attributes that belong to a Answer or Question)
                    '  Most will pass the strLookupKey, Column Header, ref to the attribute table.
                    FillAttributeDataset(strLookupKey, datAnswers)

                    'For each row in the datAnswers attributes table...
                    For Each rowAnswers In datAnswers.Rows
                        'Convert the row #1 for whatever column was specified in the strLookupKey to string
                        strAttributeValue = rowAnswers("AttrValue").ToString

                        'The overall answer is not blank, wasn't actually empty in the source
                        If Not strAttributeValue = "" Then
                            ans.Visible = True
                        End If

                    Next

                    '    pass the question name they are stored the attribute table, then the attribute column that should be checks(look up all the values that exist for that column), then the value that should exist in column two, then the value that should exist in column three.
                    strLookupKey = "SELECT AttrValue FROM Attributes WHERE "
                    strLookupKey = strLookupKey & "Attr1 = '" & EscapeSqlLiteral(strSubCategory) & "::*All'"
                    '   pull the GroupID from the questions attribute set, we are creating the questions, so we should really know what its set is.
                    strLookupKey = strLookupKey & " AND GroupID = 338"
                    datAnswers = Nothing
                    rowAnswers = Nothing
                    '  Pull all the Attribute table (attributes that belong to a Answer or Question)
                    '  Most will pass the strLookupKey, Column Header, ref to the attribute table.
                    FillAttributeDataset(strLookupKey, datAnswers)

                    'For each row in the datAnswers attributes table...
                    For Each rowAnswers In datAnswers.Rows
                        'Convert the row #1 for whatever column was specified in the strLookupKey to string
                        strAttributeValue = rowAnswers("AttrValue").ToString

                        'The overall answer is not blank, wasn't actually empty in the source
                        If Not strAttributeValue = "" Then
                            ans.Visible = True
                        End If
                    Next

                    strLookupKey = "SELECT AttrValue FROM Attributes WHERE "
                    strLookupKey = strLookupKey & "Attr1 = '*All::" & EscapeSqlLiteral(strTempSubCategory) & "'"
                    '   pull the GroupID from the questions attribute set, we are creating the questions, so we should really know what its set is.
                    strLookupKey = strLookupKey & " AND GroupID = 338"
                    datAnswers = Nothing
                    rowAnswers = Nothing
                    '  Pull all the Attribute table (attributes that belong to a Answer or Question)
                    '  Most will pass the strLookupKey, Column Header, ref to the attribute table.
                    FillAttributeDataset(strLookupKey, datAnswers)

                    'For each row in the datAnswers attributes table...
                    For Each rowAnswers In datAnswers.Rows
                        'Convert the row #1 for whatever column was specified in the strLookupKey to string
                        strAttributeValue = rowAnswers("AttrValue").ToString

                        'The overall answer is not blank, wasn't actually empty in the source
                        If Not strAttributeValue = "" Then
                            ans.Visible = True
                        End If
                    Next

                Next

                ' Same rule for SubCategory: the *All wildcard answer is hidden after the loop and
                ' must exist under that key.
                SubCategory.Answers("*All").Visible = False

            End If

            ' These are the current selections the remaining filters depend on. Box Quantity and
            ' Unit of Measure are read again later, because this method changes them before the
            ' part lookup.
            strSeries = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Component Parts", "Component Product", True, "")
            strBoxQuantity = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Component Parts", "Box Quantity", True, "")
            strUnitOfMeasure = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Component Parts", "Unit of Measure", True, "")
            strLookupType = "-"
            wndSourceWindow = SourceWindow
            blnTypeCheck = False
            blnColorCheck = False
            blnPartFound = False

            'Fix the Types asnswers so that only the right type can be selected in the drop down for that part number
            If Type IsNot Nothing Then
                ' Same pattern as above: every type is hidden, then shown again only if a row
                ' matches the current subcategory and series.
                Type.Answers.HideAllAnswers()

                For Each ans As Answer In Type.Answers
                    strTempType = ans.BackendName

                    Select Case strUnitOfMeasure
                        Case "Each"
                            strBoxQuantity = "0"
                    End Select

                    strLookupKey = "SELECT AttrValue FROM Attributes WHERE "
                    ' The key uses the current selections, strSubCategory::strSeries, with each
                    ' candidate type in Attr2. The fallback keys are *All::strSeries and
                    ' *All::*All.
                    strLookupKey = strLookupKey & "Attr1 = '" & EscapeSqlLiteral(strSubCategory) & "::" & EscapeSqlLiteral(strSeries) & "'"
                    '   pass the question name they are stored the attribute table, then the attribute column that should be checks(look up all the values that exist for that column), then the value that should exist in column two, then the value that should exist in column three.
                    strLookupKey = strLookupKey & " AND Attr2 = '" & EscapeSqlLiteral(strTempType) & "'"

                    '    pull the GroupID from the questions attribute set, we are creating the questions, so we should really know what its set is.
                    strLookupKey = strLookupKey & " AND GroupID = 338"
                    datAnswers = Nothing
                    rowAnswers = Nothing
                    '  Pull all the Attribute table (attributes that belong to a Answer or Question)
                    '  Most will pass the strLookupKey, Column Header, ref to the attribute table.
                    FillAttributeDataset(strLookupKey, datAnswers)

                    'For each row in the datAnswers attributes table...
                    For Each rowAnswers In datAnswers.Rows
                        'Convert the row #1 for whatever column was specified in the strLookupKey to string
                        strAttributeValue = rowAnswers("AttrValue").ToString

                        'The overall answer is not blank, wasn't actually empty in the source
                        If Not strAttributeValue = "" Then
                            blnTypeCheck = True
                            ans.Visible = True
                        End If
                    Next

                    strLookupKey = "SELECT AttrValue FROM Attributes WHERE "
                    strLookupKey = strLookupKey & "Attr1 = '*All::" & EscapeSqlLiteral(strSeries) & "'"
                    strLookupKey = strLookupKey & " AND Attr2 = '" & EscapeSqlLiteral(strTempType) & "'"
                    '   pull the GroupID from the questions attribute set, we are creating the questions, so we should really know what its set is.
                    strLookupKey = strLookupKey & " AND GroupID = 338"
                    datAnswers = Nothing
                    rowAnswers = Nothing
                    '  Pull all the Attribute table (attributes that belong to a Answer or Question)
                    '  Most will pass the strLookupKey, Column Header, ref to the attribute table.
                    FillAttributeDataset(strLookupKey, datAnswers)

                    'For each row in the datAnswers attributes table...
                    For Each rowAnswers In datAnswers.Rows
                        'Convert the row #1 for whatever column was specified in the strLookupKey to string
                        strAttributeValue = rowAnswers("AttrValue").ToString

                        'The overall answer is not blank, wasn't actually empty in the source
                        If Not strAttributeValue = "" Then
                            blnTypeCheck = True
                            ans.Visible = True
                        End If
                    Next
                    strLookupKey = "SELECT AttrValue FROM Attributes WHERE "
                    strLookupKey = strLookupKey & "Attr1 = '*All::*All'"
                    strLookupKey = strLookupKey & " AND Attr2 = '" & EscapeSqlLiteral(strTempType) & "'"
                    '   pull the GroupID from the questions attribute set, we are creating the questions, so we should really know what its set is.
                    strLookupKey = strLookupKey & " AND GroupID = 338"
                    datAnswers = Nothing
                    rowAnswers = Nothing
                    '  Pull all the Attribute table (attributes that belong to a Answer or Question)
                    '  Most will pass the strLookupKey, Column Header, ref to the attribute table.
                    FillAttributeDataset(strLookupKey, datAnswers)

                    'For each row in the datAnswers attributes table...
                    For Each rowAnswers In datAnswers.Rows
                        'Convert the row #1 for whatever column was specified in the strLookupKey to string
                        strAttributeValue = rowAnswers("AttrValue").ToString

                        'The overall answer is not blank, wasn't actually empty in the source
                        If Not strAttributeValue = "" Then
                            blnTypeCheck = True
                            ans.Visible = True

                        End If
                    Next
                Next

                ' blnTypeCheck is shared by all Type answers, so the customer-service answer is
                ' shown only when no type matched at all. That answer must exist under exactly
                ' this key.
                If blnTypeCheck = False Then
                    Type.Answers("Part Not in Sharepoint - Contact Customer Service").Visible = True
                End If
            End If

            'pass the question name they are stored the attribute table, then the attribute column that should be checks(look up all the values that exist for that column), then the value that should exist in column two, then the value that should exist in column three.
            strType = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Component Parts", "Type", True, "")
            strPartNumber = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Component Parts", "Part Number", True, "")
            'Fix the Color asnswers so that only the right type can be selected in the drop down for that part number.
            If Color IsNot Nothing Then
                Color.Answers.HideAllAnswers()

                For Each ans As Answer In Color.Answers
                    strTempColor = ans.BackendName
                    ' Colors are always checked against the Each unit with box quantity 0,
                    ' whatever unit of measure is currently chosen. A color therefore appears only
                    ' if a row ending in Each::0 exists for it. This overwrites strUnitOfMeasure
                    ' and strBoxQuantity, so both are read again from the window before any later
                    ' key uses them.
                    strUnitOfMeasure = "Each"
                    Select Case strUnitOfMeasure
                        Case "Each"
                            strBoxQuantity = "0"
                    End Select

                    strLookupKey = "SELECT AttrValue FROM Attributes WHERE "
                    ' Attr2 is the currently selected type. Attr3 is the candidate color joined
                    ' with Each and 0, for example 'Clear::Each::0'.
                    strLookupKey = strLookupKey & "Attr1 = '" & EscapeSqlLiteral(strSubCategory) & "::" & EscapeSqlLiteral(strSeries) & "'"
                    '   pass the question name they are stored the attribute table, then the attribute column that should be checks(look up all the values that exist for that column), then the value that should exist in column two, then the value that should exist in column three.
                    strLookupKey = strLookupKey & " AND Attr2 = '" & EscapeSqlLiteral(strType) & "'"
                    '   pass the question name they are stored the attribute table, then the attribute column that should be checked(strUnitOfMeasure, strQuantity), then the value that should exist in column two, then the value that should exist in column three.
                    strLookupKey = strLookupKey & " AND Attr3 = '" & EscapeSqlLiteral(strTempColor) & "::" & EscapeSqlLiteral(strUnitOfMeasure) & "::" & EscapeSqlLiteral(strBoxQuantity) & "'"
                    strLookupKey = strLookupKey & " AND GroupID = 338"
                    datAnswers = Nothing
                    rowAnswers = Nothing
                    '  Pull all the Attribute table (attributes that belong to a Answer or Question)
                    '  Most will pass the strLookupKey, Column Header, ref to the attribute table.
                    FillAttributeDataset(strLookupKey, datAnswers)

                    'For each row in the datAnswers attributes table...
                    For Each rowAnswers In datAnswers.Rows
                        'Convert the row #1 for whatever column was specified in the strLookupKey to string
                        strAttributeValue = rowAnswers("AttrValue").ToString

                        'The overall answer is not blank, wasn't actually empty in the source
                        If Not strAttributeValue = "" Then
                            blnColorCheck = True
                            ans.Visible = True
                        End If
                    Next

                    strLookupKey = "SELECT AttrValue FROM Attributes WHERE "
                    strLookupKey = strLookupKey & "Attr1 = '*All::" & EscapeSqlLiteral(strSeries) & "'"
                    strLookupKey = strLookupKey & " AND Attr2 = '" & EscapeSqlLiteral(strType) & "'"
                    '   pass the question name they are stored the attribute table, then the attribute column that should be checked(strUnitOfMeasure, strQuantity), then the value that should exist in column two, then the value that should exist in column three.
                    strLookupKey = strLookupKey & " AND Attr3 = '" & EscapeSqlLiteral(strTempColor) & "::" & EscapeSqlLiteral(strUnitOfMeasure) & "::" & EscapeSqlLiteral(strBoxQuantity) & "'"
                    strLookupKey = strLookupKey & " AND GroupID = 338"
                    datAnswers = Nothing
                    rowAnswers = Nothing
                    '  Pull all the Attribute table (attributes that belong to a Answer or Question)
                    '  Most will pass the strLookupKey, Column Header, ref to the attribute table.
                    FillAttributeDataset(strLookupKey, datAnswers)

                    'For each row in the datAnswers attributes table...
                    For Each rowAnswers In datAnswers.Rows
                        'Convert the row #1 for whatever column was specified in the strLookupKey to string
                        strAttributeValue = rowAnswers("AttrValue").ToString

                        'The overall answer is not blank, wasn't actually empty in the source
                        If Not strAttributeValue = "" Then
                            blnColorCheck = True
                            ans.Visible = True
                        End If
                    Next

                    strLookupKey = "SELECT AttrValue FROM Attributes WHERE "
                    strLookupKey = strLookupKey & "Attr1 = '*All::*All'"
                    strLookupKey = strLookupKey & " AND Attr2 = '" & EscapeSqlLiteral(strType) & "'"
                    '   pass the question name they are stored the attribute table, then the attribute column that should be checked(strUnitOfMeasure, strQuantity), then the value that should exist in column two, then the value that should exist in column three.
                    strLookupKey = strLookupKey & " AND Attr3 = '" & EscapeSqlLiteral(strTempColor) & "::" & EscapeSqlLiteral(strUnitOfMeasure) & "::" & EscapeSqlLiteral(strBoxQuantity) & "'"
                    strLookupKey = strLookupKey & " AND GroupID = 338"
                    datAnswers = Nothing
                    rowAnswers = Nothing
                    '  Pull all the Attribute table (attributes that belong to a Answer or Question)
                    '  Most will pass the strLookupKey, Column Header, ref to the attribute table.
                    FillAttributeDataset(strLookupKey, datAnswers)

                    'For each row in the datAnswers attributes table...
                    For Each rowAnswers In datAnswers.Rows
                        'Convert the row #1 for whatever column was specified in the strLookupKey to string
                        strAttributeValue = rowAnswers("AttrValue").ToString

                        'The overall answer is not blank, wasn't actually empty in the source
                        If Not strAttributeValue = "" Then
                            blnColorCheck = True
                            ans.Visible = True
                        End If
                    Next

                Next

                If blnColorCheck = False Then
                    ' Same rule for Color: the customer-service answer appears only when no color
                    ' matched. It must exist under exactly this key.
                    Color.Answers("Part Not in Sharepoint - Contact Customer Service").Visible = True
                End If
            End If

            'this one is tricky because depending on the color selection the answers for the box quantity change
            strColor = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Component Parts", "Color", True, "")
            'Fix the UnitofMeasurec asnswers so that only the right type can be selected in the drop down for that part number.
            If UnitofMeasure IsNot Nothing Then
                UnitofMeasure.Answers.HideAllAnswers()

                For Each ans As Answer In UnitofMeasure.Answers
                    strTempUOM = ans.BackendName

                    ' A unit of measure is shown if any box quantity answer yields a matching row.
                    ' If BoxQuantity has no answers, this inner loop never runs and every unit
                    ' stays hidden.
                    For Each oBoxQtyAnswer As Answer In BoxQuantity.Answers
                        strTempBoxQuantity = oBoxQtyAnswer.BackendName

                        ' For Each the box quantity is always "0", so every pass of the inner loop
                        ' repeats the same four queries for that unit.
                        Select Case strTempUOM
                            Case "Each"
                                strTempBoxQuantity = "0"
                        End Select

                        strLookupKey = "SELECT AttrValue FROM Attributes WHERE "

                        ' Attr3 is the current color with each candidate unit and quantity; for
                        ' example Clear, Box and 12 give 'Clear::Box::12'. Four Attr1 keys are
                        ' tried: the exact key, *All::series, subcategory::*All and *All::*All.
                        strLookupKey = strLookupKey & "Attr1 = '" & EscapeSqlLiteral(strSubCategory) & "::" & EscapeSqlLiteral(strSeries) & "'"

                        '   pass the question name they are stored the attribute table, then the attribute column that should be checks(look up all the values that exist for that column), then the value that should exist in column two, then the value that should exist in column three.
                        strLookupKey = strLookupKey & " AND Attr2 = '" & EscapeSqlLiteral(strType) & "'"
                        '   pass the question name they are stored the attribute table, then the attribute column that should be checked(strUnitOfMeasure, strQuantity), then the value that should exist in column two, then the value that should exist in column three.
                        strLookupKey = strLookupKey & " AND Attr3 = '" & EscapeSqlLiteral(strColor) & "::" & EscapeSqlLiteral(strTempUOM) & "::" & EscapeSqlLiteral(strTempBoxQuantity) & "'"
                        '    pull the GroupID from the questions attribute set, we are creating the questions, so we should really know what its set is.
                        strLookupKey = strLookupKey & " AND GroupID = 338"
                        datAnswers = Nothing
                        rowAnswers = Nothing
                        '  Pull all the Attribute table (attributes that belong to a Answer or Question)
                        '  Most will pass the strLookupKey, Column Header, ref to the attribute table.
                        FillAttributeDataset(strLookupKey, datAnswers)
                        'For each row in the datAnswers attributes table...
                        For Each rowAnswers In datAnswers.Rows
                            'Convert the row #1 for whatever column was specified in the strLookupKey to string
                            strAttributeValue = rowAnswers("AttrValue").ToString

                            'The overall answer is not blank, wasn't actually empty in the source
                            If Not strAttributeValue = "" Then
                                ans.Visible = True
                            End If
                        Next

                        strLookupKey = "SELECT AttrValue FROM Attributes WHERE "
                        strLookupKey = strLookupKey & "Attr1 = '*All::" & EscapeSqlLiteral(strSeries) & "'"
                        strLookupKey = strLookupKey & " AND Attr2 = '" & EscapeSqlLiteral(strType) & "'"
                        '   pass the question name they are stored the attribute table, then the attribute column that should be checked(strUnitOfMeasure, strQuantity), then the value that should exist in column two, then the value that should exist in column three.
                        strLookupKey = strLookupKey & " AND Attr3 = '" & EscapeSqlLiteral(strColor) & "::" & EscapeSqlLiteral(strTempUOM) & "::" & EscapeSqlLiteral(strTempBoxQuantity) & "'"
                        '    pull the GroupID from the questions attribute set, we are creating the questions, so we should really know what its set is.
                        strLookupKey = strLookupKey & " AND GroupID = 338"
                        datAnswers = Nothing
                        rowAnswers = Nothing
                        '  Pull all the Attribute table (attributes that belong to a Answer or Question)
                        '  Most will pass the strLookupKey, Column Header, ref to the attribute table.
                        FillAttributeDataset(strLookupKey, datAnswers)
                        'For each row in the datAnswers attributes table...
                        For Each rowAnswers In datAnswers.Rows
                            'Convert the row #1 for whatever column was specified in the strLookupKey to string
                            strAttributeValue = rowAnswers("AttrValue").ToString

                            'The overall answer is not blank, wasn't actually empty in the source
                            If Not strAttributeValue = "" Then
                                ans.Visible = True
                            End If
                        Next


                        strLookupKey = "SELECT AttrValue FROM Attributes WHERE "
                        strLookupKey = strLookupKey & "Attr1 = '" & EscapeSqlLiteral(strSubCategory) & "::*All'"
                        strLookupKey = strLookupKey & " AND Attr2 = '" & EscapeSqlLiteral(strType) & "'"
                        '   pass the question name they are stored the attribute table, then the attribute column that should be checked(strUnitOfMeasure, strQuantity), then the value that should exist in column two, then the value that should exist in column three.
                        strLookupKey = strLookupKey & " AND Attr3 = '" & EscapeSqlLiteral(strColor) & "::" & EscapeSqlLiteral(strTempUOM) & "::" & EscapeSqlLiteral(strTempBoxQuantity) & "'"
                        '    pull the GroupID from the questions attribute set, we are creating the questions, so we should really know what its set is.
                        strLookupKey = strLookupKey & " AND GroupID = 338"
                        datAnswers = Nothing
                        rowAnswers = Nothing
                        '  Pull all the Attribute table (attributes that belong to a Answer or Question)
                        '  Most will pass the strLookupKey, Column Header, ref to the attribute table.
                        FillAttributeDataset(strLookupKey, datAnswers)
                        'For each row in the datAnswers attributes table...
                        For Each rowAnswers In datAnswers.Rows
                            'Convert the row #1 for whatever column was specified in the strLookupKey to string
                            strAttributeValue = rowAnswers("AttrValue").ToString

                            'The overall answer is not blank, wasn't actually empty in the source
                            If Not strAttributeValue = "" Then
                                ans.Visible = True
                            End If
                        Next

                        strLookupKey = "SELECT AttrValue FROM Attributes WHERE "
                        strLookupKey = strLookupKey & "Attr1 = '*All::*All'"
                        strLookupKey = strLookupKey & " AND Attr2 = '" & EscapeSqlLiteral(strType) & "'"
                        '   pass the question name they are stored the attribute table, then the attribute column that should be checked(strUnitOfMeasure, strQuantity), then the value that should exist in column two, then the value that should exist in column three.
                        strLookupKey = strLookupKey & " AND Attr3 = '" & EscapeSqlLiteral(strColor) & "::" & EscapeSqlLiteral(strTempUOM) & "::" & EscapeSqlLiteral(strTempBoxQuantity) & "'"
                        '    pull the GroupID from the questions attribute set, we are creating the questions, so we should really know what its set is.
                        strLookupKey = strLookupKey & " AND GroupID = 338"
                        datAnswers = Nothing
                        rowAnswers = Nothing
                        '  Pull all the Attribute table (attributes that belong to a Answer or Question)
                        '  Most will pass the strLookupKey, Column Header, ref to the attribute table.
                        FillAttributeDataset(strLookupKey, datAnswers)
                        'For each row in the datAnswers attributes table...
                        For Each rowAnswers In datAnswers.Rows
                            'Convert the row #1 for whatever column was specified in the strLookupKey to string
                            strAttributeValue = rowAnswers("AttrValue").ToString

                            'The overall answer is not blank, wasn't actually empty in the source
                            If Not strAttributeValue = "" Then
                                ans.Visible = True
                                ' All Box Quantity answers are hidden again before the Box
                                ' Quantity filter further down. Visibility set here does not reach
                                ' the user.
                                oBoxQtyAnswer.Visible = True
                            End If
                        Next
                    Next
                Next
            End If

            ' Read again because the color loop above forced strUnitOfMeasure to Each. Without
            ' this read the Box Quantity filter would always see Each and skip itself.
            strUnitOfMeasure = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Component Parts", "Unit of Measure", True, "")
            If BoxQuantity IsNot Nothing Then
                BoxQuantity.Answers.HideAllAnswers()
                blnBoxQuantityFound = False
                'Fix the Box Quantity asnswers so that only the right quantity can be selected in the drop down for that part number.
                If strUnitOfMeasure <> "Each" Then

                    For Each ans As Answer In BoxQuantity.Answers
                        strTempBoxQuantity = ans.BackendName

                        Select Case strUnitOfMeasure
                            Case "Each"
                                strTempBoxQuantity = "0"
                        End Select
                        strLookupKey = "SELECT AttrValue FROM Attributes WHERE "
                        ' Each Box Quantity answer is tested against the current subcategory,
                        ' series, type, color and unit. Any non-empty row shows it and marks the
                        ' question as needed.
                        strLookupKey = strLookupKey & "Attr1 = '" & EscapeSqlLiteral(strSubCategory) & "::" & EscapeSqlLiteral(strSeries) & "'"
                        strLookupKey = strLookupKey & " AND Attr2 = '" & EscapeSqlLiteral(strType) & "'"
                        strLookupKey = strLookupKey & " AND Attr3 = '" & EscapeSqlLiteral(strColor) & "::" & EscapeSqlLiteral(strUnitOfMeasure) & "::" & EscapeSqlLiteral(strTempBoxQuantity) & "'"
                        '    pull the GroupID from the questions attribute set, we are creating the questions, so we should really know what its set is.
                        strLookupKey = strLookupKey & " AND GroupID = 338"
                        '  Pull all the Attribute table (attributes that belong to a Answer or Question)
                        '  Most will pass the strLookupKey, Column Header, ref to the attribute table.
                        datAnswers = Nothing
                        rowAnswers = Nothing
                        FillAttributeDataset(strLookupKey, datAnswers)
                        'For each row in the datAnswers attributes table...
                        For Each rowAnswers In datAnswers.Rows
                            'Convert the row #1 for whatever column was specified in the strLookupKey to string
                            strAttributeValue = rowAnswers("AttrValue").ToString

                            'The overall answer is not blank, wasn't actually empty in the source
                            If Not strAttributeValue = "" Then
                                blnBoxQuantityFound = True
                                ans.Visible = True
                            End If
                        Next

                        strLookupKey = "SELECT AttrValue FROM Attributes WHERE "
                        strLookupKey = strLookupKey & "Attr1 = '*All::" & EscapeSqlLiteral(strSeries) & "'"
                        strLookupKey = strLookupKey & " AND Attr2 = '" & EscapeSqlLiteral(strType) & "'"
                        '   pass the question name they are stored the attribute table, then the attribute column that should be checked(strUnitOfMeasure, strQuantity), then the value that should exist in column two, then the value that should exist in column three.
                        strLookupKey = strLookupKey & " AND Attr3 = '" & EscapeSqlLiteral(strColor) & "::" & EscapeSqlLiteral(strUnitOfMeasure) & "::" & EscapeSqlLiteral(strTempBoxQuantity) & "'"
                        '    pull the GroupID from the questions attribute set, we are creating the questions, so we should really know what its set is.
                        strLookupKey = strLookupKey & " AND GroupID = 338"
                        '  Pull all the Attribute table (attributes that belong to a Answer or Question)
                        '  Most will pass the strLookupKey, Column Header, ref to the attribute table.
                        datAnswers = Nothing
                        rowAnswers = Nothing
                        FillAttributeDataset(strLookupKey, datAnswers)
                        'For each row in the datAnswers attributes table...
                        For Each rowAnswers In datAnswers.Rows
                            'Convert the row #1 for whatever column was specified in the strLookupKey to string
                            strAttributeValue = rowAnswers("AttrValue").ToString

                            'The overall answer is not blank, wasn't actually empty in the source
                            If Not strAttributeValue = "" Then
                                blnBoxQuantityFound = True
                                ans.Visible = True
                            End If
                        Next

                        strLookupKey = "SELECT AttrValue FROM Attributes WHERE "
                        strLookupKey = strLookupKey & "Attr1 = '" & EscapeSqlLiteral(strSubCategory) & "::*All'"
                        strLookupKey = strLookupKey & " AND Attr2 ='" & EscapeSqlLiteral(strType) & "'"
                        '   pass the question name they are stored the attribute table, then the attribute column that should be checked(strUnitOfMeasure, strQuantity), then the value that should exist in column two, then the value that should exist in column three.
                        strLookupKey = strLookupKey & " AND Attr3 = '" & EscapeSqlLiteral(strColor) & "::" & EscapeSqlLiteral(strUnitOfMeasure) & "::" & EscapeSqlLiteral(strTempBoxQuantity) & "'"
                        '    pull the GroupID from the questions attribute set, we are creating the questions, so we should really know what its set is.
                        strLookupKey = strLookupKey & " AND GroupID = 338"
                        '  Pull all the Attribute table (attributes that belong to a Answer or Question)
                        '  Most will pass the strLookupKey, Column Header, ref to the attribute table.
                        datAnswers = Nothing
                        rowAnswers = Nothing
                        FillAttributeDataset(strLookupKey, datAnswers)
                        'For each row in the datAnswers attributes table...
                        For Each rowAnswers In datAnswers.Rows
                            'Convert the row #1 for whatever column was specified in the strLookupKey to string
                            strAttributeValue = rowAnswers("AttrValue").ToString

                            'The overall answer is not blank, wasn't actually empty in the source
                            If Not strAttributeValue = "" Then
                                blnBoxQuantityFound = True
                                ans.Visible = True
                            End If
                        Next

                        strLookupKey = "SELECT AttrValue FROM Attributes WHERE "
                        strLookupKey = strLookupKey & "Attr1 = '*All::*All'"
                        strLookupKey = strLookupKey & " AND Attr2 ='" & EscapeSqlLiteral(strType) & "'"
                        '   pass the question name they are stored the attribute table, then the attribute column that should be checked(strUnitOfMeasure, strQuantity), then the value that should exist in column two, then the value that should exist in column three.
                        strLookupKey = strLookupKey & " AND Attr3 = '" & EscapeSqlLiteral(strColor) & "::" & EscapeSqlLiteral(strUnitOfMeasure) & "::" & EscapeSqlLiteral(strTempBoxQuantity) & "'"
                        '    pull the GroupID from the questions attribute set, we are creating the questions, so we should really know what its set is.
                        strLookupKey = strLookupKey & " AND GroupID = 338"
                        '  Pull all the Attribute table (attributes that belong to a Answer or Question)
                        '  Most will pass the strLookupKey, Column Header, ref to the attribute table.
                        datAnswers = Nothing
                        rowAnswers = Nothing
                        FillAttributeDataset(strLookupKey, datAnswers)
                        'For each row in the datAnswers attributes table...
                        For Each rowAnswers In datAnswers.Rows
                            'Convert the row #1 for whatever column was specified in the strLookupKey to string
                            strAttributeValue = rowAnswers("AttrValue").ToString

                            'The overall answer is not blank, wasn't actually empty in the source
                            If Not strAttributeValue = "" Then
                                blnBoxQuantityFound = True
                                ans.Visible = True
                            End If
                        Next

                    Next
                End If

                If blnBoxQuantityFound = True Then
                    BoxQuantity.Visible = True
                Else
                    ' With no matching quantity the question is reset to answer 0 and hidden. This
                    ' includes every case where the unit of measure is Each. The Box Quantity read
                    ' below then returns that answer's backend value, and an empty value becomes
                    ' "0".
                    BoxQuantity.SetCurrentAnswer(0)
                    BoxQuantity.Visible = False
                End If
            End If

            ' These are fresh reads for the part-number key. strUnitOfMeasure and strBoxQuantity
            ' were overwritten inside the loops above, and Box Quantity may just have been reset
            ' to answer 0.
            strColor = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Component Parts", "Color", True, "")
            strUnitOfMeasure = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Component Parts", "Unit of Measure", True, "")
            strBoxQuantity = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Component Parts", "Box Quantity", True, "")


            ' Every part number is hidden first. Afterwards at most the looked-up number, or the
            ' customer-service answer, is shown again.
            PartNumber.Answers.HideAllAnswers()

            ' Rows for the Each unit are stored with box quantity 0, as the loops above assume. An
            ' empty Box Quantity is treated as 0 so the key takes a form such as "Clear::Each::0".
            If strBoxQuantity = "" Then
                strBoxQuantity = "0"
            End If

            'New string index will be '%Component Series%::%CurrentBackEndTargetedAnswerValue% for 'Component Product question
            strKey = strSubCategory & "::" & strSeries
            strLookupType = strType
            ' Built the same way as the Attr3 values above, for example "Clear::Box::12".
            strAttrValue = strColor & "::" & strUnitOfMeasure & "::" & strBoxQuantity

            ' The group is passed as the text "338". An empty result means no row matched and
            ' starts the next fallback.
            strPartNumber = CommonConstants.PK_LookupAttribute(wndSourceWindow, "338", strKey, strLookupType, strAttrValue)
            If strPartNumber <> "" Then
                blnPartFound = True
            End If

            'This shouldnt be hard coded!! as we creat more and more attrs this list gets to long. 
            If strPartNumber = "" Then
                ' The fallbacks run in a fixed order and the first non-empty result wins. The full
                ' wildcard *All::*All is tried before the half-wildcard keys *All::series and
                ' subcategory::*All. Reordering these blocks can change which part number is
                ' picked when several rows match.
                strKey = "*All::*All"
                strPartNumber = CommonConstants.PK_LookupAttribute(wndSourceWindow, "338", strKey, strLookupType, strAttrValue)
                If strPartNumber <> "" Then
                    blnPartFound = True
                End If
            End If

            If strPartNumber = "" Then
                strKey = "*All::" & strSeries
                strPartNumber = CommonConstants.PK_LookupAttribute(wndSourceWindow, "338", strKey, strLookupType, strAttrValue)
                If strPartNumber <> "" Then
                    blnPartFound = True
                End If
            End If

            If strPartNumber = "" Then
                strKey = strSubCategory & "::*All"
                strPartNumber = CommonConstants.PK_LookupAttribute(wndSourceWindow, "338", strKey, strLookupType, strAttrValue)
                If strPartNumber <> "" Then
                    blnPartFound = True
                End If
            End If

            ' Only the text before the first "::" is kept when the stored value has more parts;
            ' for example "P100::X" gives "P100". A value without "::", or an empty value, splits
            ' into one element (UBound 0) and is used unchanged.
            strtemp = Split(strPartNumber, "::")

            If UBound(strtemp) > 0 Then
                strPartNumber = strtemp(0)
            End If

            ' The looked-up number is shown only when it matches the key of an existing Part
            ' Number answer. The indexer result is checked for Nothing before use.
            If Not PartNumber.Answers(strPartNumber) Is Nothing Then
                PartNumber.Answers(strPartNumber).Visible = True
            End If

            ' When none of the four lookups returned a part number, the customer-service answer is
            ' offered instead of a part.
            If blnPartFound = False Then
                PartNumber.Answers("Part Not in Sharepoint - Contact Customer Service").Visible = True
            Else
                PartNumber.Visible = True
            End If

            ' Validation runs last, after every question's answers have been filtered, so each
            ' question is checked against the answers left visible.
            ValidateCurrentQuestion(Series, Nothing)
            ValidateCurrentQuestion(SubCategory, Nothing)
            ValidateCurrentQuestion(Type, Nothing)
            ValidateCurrentQuestion(Color, Nothing)
            ValidateCurrentQuestion(UnitofMeasure, Nothing)
            ValidateCurrentQuestion(BoxQuantity, Nothing)
            ValidateCurrentQuestion(PartNumber, Nothing)
        End If
    End Sub

#End Region

End Class
