Option Strict Off
Option Explicit On

Imports System.Text
Imports WeltaRia.Tables
Imports TormeVex.GeneralMath
Imports TormeVex
Imports ZALDETIA.DataCommon

Partial Public Class NonCS_Description
    Inherits VSAPKLibrary

#Region "constants"

#End Region

    Public Overridable Sub Desc_BuildCustomDescriptions(ByVal SourceCommon As VSACommon, ByVal DescriptionClass As clsDescription)
        'loop through the custom description classes
        'define any group and option table overrides
        'Find any dimensions or questions (or group or option attributes)
        'get the output answer
        'apply those attributes either for the header, group or each option
        'add to custom description class
        'the clsCustomDescription will determine the order of description placement upon output
        'The SourceCommon object must contain a populated window that is a product that this method is capable of handling
        'Purpose - build any custom descriptions based on the info defined in description class
        'the input description class must be included in the sourcecommon object (as well as any derived child objects like eids, etc.)
        Dim oCustDesc As clsCustomDescription
        Dim iHeaderNum As Integer
        Dim iFound As Integer
        Dim oCommon As AVSACommon
        Dim oAttributes As IDictionary(Of String, String)
        Dim sOrigTableSetting As String
        Dim sTempValue As String
        Dim sAttr2 As String
        Dim sVal As String
        Dim sDesc As String

        For Each iHeaderNum In DescriptionClass.CustomDescriptionList.Keys
            oCustDesc = DescriptionClass.CustomDescriptionList.Item(iHeaderNum)

            'add the custom description header to output
            sTempValue = ""
            iFound = 0
            'the custom description is always applied at header level
            'the attributes above the header level will be applied from the source common
            oAttributes = DataAccess.LookupAttributesByAttr1And2("Header", "N/A", iHeaderNum)
            For Each sAttr2 In oAttributes.Keys
                'may have multiple headers defined
                If Integer.TryParse(sAttr2, iFound) Then
                    ' Each integer Attr2 key is a position within the header, and its value is the
                    ' text placed there. Non-integer keys are skipped.
                    oCustDesc.AddItem(iFound, oAttributes.Item(sAttr2), 1)
                End If
            Next sAttr2

            'get the 'windows collection' that contains the sub-unit info from the source common object
            oCommon = SourceCommon
            ' When the first window carries no sub-unit name, the original common, if any,
            ' supplies the sub-unit display name.
            If oCommon.Windows.Item(0).SubUnitName = String.Empty AndAlso DescriptionClass.OriginalCommon IsNot Nothing Then
                oCommon = DescriptionClass.OriginalCommon
            End If
            If oCommon.Windows.Count > 0 AndAlso oCommon.Windows.Item(0).SubUnitDisplayName <> String.Empty Then
                sTempValue = DataAccess.LookupAttribute("SubUnitName", "N/A", "N/A", iHeaderNum.ToString)

                If Integer.TryParse(sTempValue, iFound) Then
                    oCustDesc.AddItem(iFound, oCommon.Windows.Item(0).SubUnitDisplayName, 1)
                End If
            End If

            ' Temp Change Attrgroup to customdesc so that it doesnt effect the grille and mull lookups as they now default to declared custom desc keyword.
            sOrigTableSetting = DescriptionClass.AttrTableGroupSettings
            ' The group table setting is switched to this header's number so that the
            ' SeriesDisplay, ProductTypeDisplay and ShapeDisplay overrides below read from the
            ' header's own table. It must be put back after the Include lookups, because later
            ' grille and mull lookups read AttrTableGroupSettings.
            DescriptionClass.AttrTableGroupSettings = iHeaderNum.ToString

            'get the 'include' info for the product from the source common object
            'there can be any combination of the product headers listed below - including none
            sTempValue = SourceCommon.LookupAttribute(iHeaderNum, "IncludeOASize", "N/A", "N/A")
            ' An empty or non-numeric setting leaves this header part out. A number gives its
            ' position in the description.
            If Integer.TryParse(sTempValue, iFound) Then
                oCustDesc.AddItem(iFound, DescriptionClass.GetProductHeaderInfo("OASize"), 1)
            End If
            sTempValue = SourceCommon.LookupAttribute(iHeaderNum, "IncludeOperation", "N/A", "N/A")
            If Integer.TryParse(sTempValue, iFound) Then
                oCustDesc.AddItem(iFound, DescriptionClass.GetProductHeaderInfo("Operation"), 1)
            End If
            sTempValue = SourceCommon.LookupAttribute(iHeaderNum, "IncludeProductType", "N/A", "N/A")
            If Integer.TryParse(sTempValue, iFound) Then
                sVal = Desc_OverrideValues("ProductTypeDisplay", DescriptionClass.GetProductHeaderInfo(ITEM_KEY_PRODUCT_TYPE), EXTRA_FIELD_PREFIX, DescriptionClass, SourceCommon)
                sVal = AddSpacesBetweenUCaseSegments(sVal)
                oCustDesc.AddItem(iFound, sVal, 1)
            End If
            sTempValue = SourceCommon.LookupAttribute(iHeaderNum, "IncludeSeries", "N/A", "N/A")
            If Integer.TryParse(sTempValue, iFound) Then
                sVal = Desc_OverrideValues("SeriesDisplay", DescriptionClass.GetProductHeaderInfo("Series"), EXTRA_FIELD_PREFIX, DescriptionClass, SourceCommon)
                sVal = AddSpacesBetweenUCaseSegments(sVal)
                oCustDesc.AddItem(iFound, sVal, 1)
            End If
            sTempValue = SourceCommon.LookupAttribute(iHeaderNum, "IncludeShape", "N/A", "N/A")
            If Integer.TryParse(sTempValue, iFound) Then
                sVal = Desc_OverrideValues("ShapeDisplay", DescriptionClass.GetProductHeaderInfo("Shape"), EXTRA_FIELD_PREFIX, DescriptionClass, SourceCommon)
                sVal = AddSpacesBetweenUCaseSegments(sVal)
                oCustDesc.AddItem(iFound, sVal, 1)
            End If

            DescriptionClass.AttrTableGroupSettings = sOrigTableSetting

            'build the description and store as appropriate

            If oCustDesc.Count > 0 Then
                sDesc = oCustDesc.BuildDescription
                ' An empty built description stores nothing, so existing description fields keep
                ' their values.
                If Len(sDesc) > 0 Then
                    'store the custom description according to the 'storeto'
                    If oCustDesc.StoreTo = LINE_ITEM_DESCRIPTION_FIELD_NAME Then
                        SourceCommon.ShortDescription = sDesc
                    ElseIf oCustDesc.StoreTo = "LongDescription" Then
                        SourceCommon.LongDescription = sDesc
                    Else
                        'store field does not currently match any other extra fields
                        'use the 'storeTo value as the name of the extra field
                        SourceCommon.ExtraFields.Add(New CommonLibrary.NameValue.clsNameValue(oCustDesc.StoreTo, sDesc))
                    End If
                End If
            End If
        Next iHeaderNum
    End Sub

    ''' <summary>
    ''' Method that will analize the current window, find all templates using PRODUCTLEVEL 7, and produce a list for lookups
    ''' </summary>
    ''' <param name="oW">The window we will analyze</param>
    ''' <param name="SourceCommon">The common to fill with any describable values</param>
    ''' <returns>A list of the hierarchy that we should use to populate lookup tables</returns>
    ''' <remarks>We need to change the logic in this function when we change product leves, this function can output the result
    ''' using the levels defined on table 6 attr 2 "ProductLevel"</remarks>
    Public Function GetDescAttrHierarchy(ByVal oW As AWindow, ByVal SourceCommon As AVSACommon) As List(Of String)
        Dim sTempVal As String = "Default" 'default goes at the lowest level
        Dim iBlockCount As Integer 'this is the number of dashes

        Dim oReturnList As New List(Of String)

        Dim iPriority As Integer
        Dim sTempPriority As String
        Dim oAttributes As IDictionary(Of String, String)
        Dim oSeparators As String()
        Dim sTempString As StringBuilder
        Dim sTempValue As String
        Dim oTempList As New SortedDictionary(Of Integer, String)
        Dim oOutput As New StringBuilder
        ' Table entries must use this same separator for their tokens to be split.
        Dim sSeperator As String = "::"

        'get the count of blocks - Seperators - so that we can adjust accordingly
        iBlockCount = 1

        'get all of the hierarchies (Product level) levels
        oAttributes = DataAccess.LookupAttributesByAttr1And2("ProductLevel", "Level", Convert.ToInt32("7"))

        'loop through all of the results and determine the starting order
        For Each sTempPriority In oAttributes.Keys
            'Parse the value and add it to a list based on priortity
            iPriority = 0
            ' Keys that are not integers cannot be ordered, so they are skipped.
            If Integer.TryParse(sTempPriority, iPriority) Then
                sTempString = New StringBuilder
                ' Entries are "::"-joined token names, and empty segments are dropped. Tokens
                ' outside the Select below yield no value, so an entry with no matching tokens is
                ' not added at all.
                oSeparators = oAttributes.Item(sTempPriority).Split(New String() {sSeperator}, StringSplitOptions.RemoveEmptyEntries)

                For Each sTestVal As String In oSeparators
                    'check to see if we are match up to a value in the window, like the series, product type, etc.
                    sTempValue = ""
                    ' Token names are matched regardless of case.
                    Select Case sTestVal.ToUpper
                        Case "SERIES"
                            sTempValue = oW.SeriesName
                        Case "PRODUCTTYPE"
                            sTempValue = oW.ProductType.ToString
                        Case "BASEPRODUCTTYPE"
                            sTempValue = oW.BaseProductType.ToString
                        Case "SHAPE"
                            sTempValue = oW.Shape.ToString
                        Case "CONFIGURATION"
                            sTempValue = oW.ProductConfiguration.ToString
                    End Select

                    'don't add anything that doesn't match
                    If Len(sTempValue.Trim) > 0 Then

                        ' The separator goes only between values, so a key never starts with "::".
                        If sTempString.Length > 0 Then
                            sTempString.Append(sSeperator)
                            sTempString.Append(sTempValue)
                        Else
                            sTempString.Append(sTempValue)
                        End If

                    End If
                Next sTestVal


                ' Each priority may appear only once, because SortedDictionary.Add throws on a
                ' duplicate key. An entry at priority 999 would clash with the Default block added
                ' after the loop.
                If sTempString.Length > 0 Then oTempList.Add(iPriority, sTempString.ToString)

            End If
        Next sTempPriority

        'Once we have processed all the values for the window add the default block and add the list to the return List
        oTempList.Add(999, "Default")
        ' SortedDictionary enumerates keys in ascending order, so lower priority numbers come
        ' first and Default is always last. For example, {2:"Shape", 1:"Series::ProductType"}
        ' gives ["A100::Casement", "Rectangle", "Default"].
        For Each iPriority In oTempList.Keys
            oReturnList.Add(oTempList.Item(iPriority))
        Next

        Return oReturnList

    End Function

    Public Function HierarchyTableLookup(ByVal Keys As List(Of String), ByVal iTable As Integer, ByVal Attr2 As String, ByVal Attr3 As String, ByVal SourceCommon As AVSACommon) As String
        'loops thru the keys returned in the HierarchyList in order
        'and stops at the first value found on the table we send

        Dim iCount As Integer
        Dim sTempVal As String = ""

        iCount = 0
        ' The keys are tried most specific first, and the first non-empty trimmed value wins. An
        ' empty key list, or no match at all, returns "".
        Do While iCount < Keys.Count AndAlso sTempVal = "" 'this should be a match
            sTempVal = SourceCommon.LookupAttribute(iTable, Keys(iCount), Attr2, Attr3).Trim
            iCount += 1
        Loop

        Return sTempVal

    End Function

    Public Sub AddQuestionToCustomDescription(ByVal DescriptionClass As clsDescription, ByVal GroupName As String, ByVal oW As AWindow, ByVal oQ As Question, ByVal SourceCommon As AVSACommon, ByVal WindowCounter As Integer)
        'determine all the tables a question may be found
        'manually loop thru the tables checking for a 'match' of the question backend and group name, if any
        'Have to so manually because of the acceptance of attribute values for question answer display, answer name, etc.
        'look at the calculation logic for the answer
        'if TRUE, find the value in the table and use the value
        'all answers are added based off hierarchy list
        'if the user needs to add the group to it somehow, they will have to resolve it in the grille table, etc.

        Dim iTable As Integer
        Dim iFoundNum As Integer
        Dim sTempString As String

        Dim bAnswerFound As Boolean
        Dim iAttr2 As Integer
        Dim sOrigTableSetting As String
        Dim oHierarchyList As List(Of String)

        Dim sTempValue As String
        Dim sAnswerName As String
        Dim sQuestionName As String
        Dim sResult As String
        Dim sAnswerDisplay As String

        ' Header numbers double as the table numbers used for the hierarchy and answer lookups.
        For Each iTable In DescriptionClass.CustomDescriptionList.Keys

            'check the custom description list for each table - get the table number for the particular header from the hierarchy list
            sTempString = HierarchyTableLookup(KeysList(oW), iTable, GroupName, oQ.BackendName, SourceCommon)

            'if table value is numeric save as integer
            If Integer.TryParse(sTempString, iFoundNum) Then
                'get the hierarchy list once per table (there may be multiple headers with the same HierarchyList if they are from different tables)
                oHierarchyList = KeysList(oW)

                'reset loop variables
                sTempValue = ""
                iAttr2 = 0

                bAnswerFound = False
                'save the tablesettings for group so that we can reset upon exit of the table
                sOrigTableSetting = DescriptionClass.AttrTableOptionSettings
                ' Option-level fields in Desc_OverrideValues, such as IgnoreQuestionVisibility,
                ' and the answer display lookup now read from this header's table. The original
                ' setting is restored after the answer is added, so the next table starts from the
                ' same value.
                DescriptionClass.AttrTableOptionSettings = iTable.ToString

                'Check to see if the answer meets declared or derfined logic and has a value or blank (if blank should still calc)
                If oQ.Visible = True Or oQ.CommonLogicValue = 2 Or (Desc_OverrideValues("IgnoreQuestionVisibility", "N/A", oQ.BackendName, DescriptionClass, SourceCommon).Trim.ToUpper = "TRUE") Then
                    ' Both are reset before each call because they are ByRef. Question types
                    ' outside the four handled ones leave them unchanged.
                    sQuestionName = String.Empty
                    sAnswerName = String.Empty

                    ' Only the question name and answer name are used. The answer display is
                    ' passed as Nothing and its output is discarded.
                    GetQuestionAndAnswerLookupValues(oQ, sQuestionName, sAnswerName, Nothing)

                    'find first header with Lookup info
                    'gets a List of 'keys' dumps the ones not matched and stops at 1st match
                    'if no match then drop originally passed tablesetting
                    sResult = GetFirstTableEntry(oHierarchyList, iTable, sQuestionName, sAnswerName)

                    'get the answer display for the method ONLY (since it is being passed to it)
                    'the questions answer display will be looked up using the tablesetting
                    sAnswerDisplay = Desc_Question_AnswerDisplay(oQ, SourceCommon, sResult, DescriptionClass, Nothing)
                    'stay defaulted to question answer display
                    DescriptionClass.CustomDescriptionList.Item(iTable).AddItem(iFoundNum, sAnswerDisplay, WindowCounter)

                End If
                'return the tablesettings to the original setting
                DescriptionClass.AttrTableOptionSettings = sOrigTableSetting

            End If
        Next iTable

    End Sub

    Public Overridable Sub AddGrilleDataToCustomDescription(ByVal DescriptionClass As clsDescription, ByVal SourceWindow As AWindow, ByVal SourceCommon As AVSACommon, ByVal GrilleInfo As Dictionary(Of String, String), ByVal UnitCounter As Integer, ByVal GlassLocation As String)
        'add the grille info to each custom description that declares it
        Dim sLocationPrefix As String = String.Empty
        ' A non-empty location adds itself plus one space, for example "Top ". GlassLocation must
        ' not be Nothing.
        If GlassLocation.Length > 0 Then
            sLocationPrefix = GlassLocation & " "
        End If

        Dim iHeaderNum As Integer
        Dim iFound As Integer
        Dim oCustDesc As clsCustomDescription
        Dim sTableSetting As String
        Dim oGrilleItem As KeyValuePair(Of String, String)
        Dim sTempValue As String
        Dim sOutput As String
        Dim sDisplayFormat As String
        Dim sDisplayValue As String
        Dim sFormatSetting As String

        For Each iHeaderNum In DescriptionClass.CustomDescriptionList.Keys
            oCustDesc = DescriptionClass.CustomDescriptionList.Item(iHeaderNum)
            sTableSetting = iHeaderNum.ToString

            For Each oGrilleItem In GrilleInfo
                sTempValue = SourceCommon.LookupAttribute(sTableSetting, oGrilleItem.Key, "N/A", "N/A")
                ' The header's table gives the position of this grille item. An empty or
                ' non-numeric value leaves the item out of that header.
                If sTempValue <> String.Empty AndAlso Integer.TryParse(sTempValue, iFound) Then
                    sOutput = String.Empty
                    Select Case oGrilleItem.Key
                        Case "GrillePattern", "GrilleApp"
                            'get the display value, default to the passed value
                            sDisplayValue = SourceCommon.LookupAttribute(sTableSetting, oGrilleItem.Key & "Display", "N/A", oGrilleItem.Value)
                            If sDisplayValue = String.Empty Then
                                sDisplayValue = oGrilleItem.Value
                            End If

                            'get the display format, default to name and answer
                            sDisplayFormat = DISPLAY_FORMAT_KEY_AND_VALUE
                            ' The setting is trimmed and uppercased so that it compares against
                            ' the uppercase format constants.
                            sFormatSetting = SourceCommon.LookupAttribute(sTableSetting, oGrilleItem.Key, "DisplayFormat", "N/A").Trim.ToUpper
                            If sFormatSetting <> String.Empty Then
                                sDisplayFormat = sFormatSetting
                            End If

                            ' A format that is neither constant leaves sOutput empty, and that
                            ' empty text is still added at the position found.
                            If sDisplayFormat = DISPLAY_FORMAT_KEY_AND_VALUE Then
                                sOutput = sLocationPrefix & AddSpacesBetweenUCaseSegments(oGrilleItem.Key) & KEY_VALUE_DELIMITER & sDisplayValue
                            ElseIf sDisplayFormat = DISPLAY_FORMAT_VALUE_ONLY Then
                                sOutput = sLocationPrefix & sDisplayValue
                            End If
                            oCustDesc.AddItem(iFound, sOutput, UnitCounter)
                        Case Else
                            ' Other grille keys add only the prefixed raw value, with no display
                            ' lookup and no format applied.
                            oCustDesc.AddItem(iFound, sLocationPrefix & oGrilleItem.Value, UnitCounter)
                    End Select
                End If
            Next oGrilleItem
        Next iHeaderNum

    End Sub

    Private Function GetFirstTableEntry(ByVal oAttrList As List(Of String), ByVal iTable As Integer, ByVal sQues As String, ByVal sAnswer As String) As String
        Dim oAttrValues As IReadOnlyList(Of FullAttributeRecord)
        Dim sAttr1 As String
        ' The first hierarchy key that has any matching record is returned, even if a less
        ' specific key would also match.
        For i As Integer = 0 To oAttrList.Count - 1 'value order is most specific to least specific so need to select the 1st match
            sAttr1 = oAttrList.Item(i)

            'get all of the attributes assigned to the first attribute value of the values
            oAttrValues = DataAccess.LookupAttributesByAttr1(iTable, sAttr1)
            If oAttrValues IsNot Nothing AndAlso oAttrValues.Count > 0 Then 'found one check if table name, group, or option match
                For Each oAttrRecord As FullAttributeRecord In oAttrValues
                    Select Case oAttrRecord.Attr2
                        ' For these record types, the question name alone is enough to match.
                        Case "DisplayFormat", "DimensionName", "QuestionName"
                            'attr3 will be a question name
                            If oAttrRecord.Attr3 = sQues Then
                                Return sAttr1
                            End If
                        Case "DimensionAnswerDisplay", "QuestionAnswerDisplay"
                            'attr3 will be a question name AND answer display
                            If oAttrRecord.Attr3 = sQues & ":" & sAnswer Then
                                Return sAttr1
                            End If
                        Case "DimensionAnswerName", "QuestionAnswerName"
                            If oAttrRecord.Attr3 = sAnswer Then
                                Return sAttr1
                            End If
                    End Select
                Next
            End If
        Next i

        ' no entries found by default so return an empty string
        Return String.Empty

    End Function

    Private Sub GetQuestionAndAnswerLookupValues(ByVal oQ As Question, ByRef QuestionName As String, ByRef AnswerName As String, ByRef AnswerDisplay As String)
        'Purpose - populate the answer name and answer display values
        'return the question name for comparison in the tables
        QuestionName = oQ.DisplayName
        ' Types outside these cases leave AnswerName and AnswerDisplay as the caller passed them.
        Select Case oQ.QuestionType
            Case QuestionTypes.NumericQuestion
                AnswerName = oQ.CurrentFloatValue.ToString
                AnswerDisplay = oQ.CurrentFloatValue.ToString
            Case QuestionTypes.MultipleChoice
                If oQ.CurrentAnswer IsNot Nothing Then
                    If Len(oQ.CurrentAnswer.StringValue) > 0 Then
                        'no reason to pad a string value (they are most likely manually entered)
                        'lookup tables define questions by names not stringvalues, e.g. answer name not answerstring
                        AnswerName = oQ.CurrentAnswer.StringValue
                        AnswerDisplay = oQ.CurrentAnswer.StringValue
                    Else

                        AnswerName = oQ.CurrentAnswer.DisplayName
                        AnswerDisplay = oQ.CurrentAnswer.DisplayName
                    End If
                Else
                    ' A multiple-choice question with no current answer falls back to its float
                    ' value.
                    AnswerName = oQ.CurrentFloatValue.ToString
                    AnswerDisplay = oQ.CurrentFloatValue.ToString
                End If
            Case QuestionTypes.Dropdown
                AnswerName = oQ.CurrentStringValue.ToString
                AnswerDisplay = oQ.CurrentStringValue.ToString
            Case QuestionTypes.Fixed
                AnswerName = oQ.CurrentStringValue
                AnswerDisplay = oQ.CurrentStringValue
        End Select

    End Sub

    Private Sub GetDimensionAndAnswerLookupValues(ByVal oD As Dimension, ByRef sDimensionName As String, ByRef sDimensionAnswer As String, ByRef sAnswerDisplay As String)
        sDimensionName = oD.DisplayName
        Select Case oD.QuestionType
            Case QuestionTypes.NumericQuestion
                ' Use the value instead of a formatted string
                sDimensionAnswer = oD.Value.ToString
                sAnswerDisplay = oD.Value.ToString
            Case QuestionTypes.MultipleChoice
                If oD.CurrentAnswer IsNot Nothing Then

                    If Len(oD.CurrentAnswer.StringValue) > 0 Then
                        'no reason to pad a string value (they are most likely manually entered)
                        'lookup tables define questions by names not stringvalues, e.g. answer name not answerstring
                        sDimensionAnswer = oD.CurrentAnswer.StringValue
                        sAnswerDisplay = oD.CurrentAnswer.StringValue
                    Else
                        sDimensionAnswer = oD.CurrentAnswer.DisplayName
                        sAnswerDisplay = oD.CurrentAnswer.DisplayName
                    End If
                Else
                    sDimensionAnswer = oD.Value.ToString
                    sAnswerDisplay = oD.Value.ToString
                End If
            Case QuestionTypes.Fixed
                ' Without a current answer, the answer outputs are left as passed in.
                If oD.CurrentAnswer IsNot Nothing Then
                    sDimensionAnswer = oD.CurrentAnswer.DisplayName
                    sAnswerDisplay = oD.CurrentAnswer.DisplayName
                End If
        End Select

    End Sub

    ''' <summary>
    ''' Purpose - apply any attributes defined on table 11 to manipulate any of the following;
    '''           Product Header Accent Characters ("HeaderAccentCharacters"), OASize
    '''           Header Line Feed Count ("LineFeedCount", NOT YET USED)
    '''           The ability to have a user define value in the Display name ("HeaderDisplayName")
    '''           Group Location Prefix discovery ("LocationPrefix")
    '''           Operation delimiter ("OperationDelimiter")
    '''           Dimension Separator discover ("DimensionSeparator")
    '''           (not yet used) Fraction Tolerance value ("FractionTolerance")
    '''           Single and multi numeric questions (type 7 & vbTestBox) with a Decimal Exist and Decimal Cumulative "Greater than zero" logic set to true, control whether to use the value directly or value * 100 ("MullValueType")
    '''           Value of a group for an operation or product type, etc.
    '''             ("OperationAnswer", "SeriesDisplay, "ProductTypeDisplay", "ShapeDisplay", "DimensionAnswerName", "DimensionAnswerDisplay", "DimensionName)
    '''           Values used to lookup the name or value of a group for an operation or product type, etc.
    '''             ("QuestionName", "QuestionAnswerName", "QuestionAnswerDisplay", "GrilleAppName", "GrillePatternName", "MullTypes")
    '''           Values used to format various group strings in the output
    '''             ("DisplayFormat", "QuestionPrefix", "QuestionAnswerPrefix", 'QuestionSuffix', 'QuestionAnswerSuffix")
    '''           Values used to determine the answers to use or ignore
    '''             (EndsLine, MullAnswerName, MullOptionDisplay, IgnoreBlankAnswers, IgnoreQuestionVisibility)
    ''' Precondition - The calling method must have instantiated the description class
    '''                and (if RUNNING A WINDOW OR COMBO COMMON FOR A GRILLE OR MULL DESCRIPTION) - SourceWindow must be passed,
    '''                or (if RUNNING A VSACOMMON NOT TIED TO A DISPLAYED WINDOW) - TableOptionSetting and TableGroupSetting must be passed
    ''' </summary>
    ''' <remarks>
    '''  NOTE - There is a dependency on removing any group level of Descript code that may currently reside inside
    '''         the applicable design (or reanalysis) descript source
    '''         Any existing overrides that are to be retained (if any), must be added by any developer to the standard of 
    '''         using table 11 group level settings
    ''' </remarks>
    Public Overridable Function Desc_OverrideValues(ByVal Field As String, ByVal OrigValue As String, ByVal sTableKey As String, ByVal DescriptionClass As clsDescription, ByVal SourceCommon As VSACommon, Optional ByVal Source As Object = Nothing) As String

        Dim sVal As String = OrigValue         'change to string to allow for special values
        Dim sTableSetting As String = Nothing
        Dim sTempVal As String

        Dim sAttr1 As String = sTableKey
        Dim sAttr2 As String = Field
        Dim sAttr3 As String = "N/A"

        ' Each field picks its table from the description class. Without one, it falls back to
        ' table "7" (header), "8" (group) or "9" (option).
        Select Case Field
            Case "HeaderAccentCharacters",
                 "LineFeedCount"
                If DescriptionClass IsNot Nothing Then
                    sTableSetting = DescriptionClass.AttrTableOverallSettings
                Else
                    sTableSetting = "7"
                End If
                ' Header-level fields ignore sTableKey. The field name itself is Attr1, and Attr2
                ' and Attr3 are "N/A".
                sAttr1 = Field
                sAttr2 = "N/A"
                sAttr3 = "N/A"

            Case "HeaderDisplayName",
                 "LocationPrefix",
                 "OperationDelimiter",
                 "DimensionSeparator",
                 "FractionTolerance",
                 "MullValueType"
                If DescriptionClass IsNot Nothing Then
                    sTableSetting = DescriptionClass.AttrTableGroupSettings
                Else
                    sTableSetting = "8"
                End If

            Case "OperationAnswer",
                 "SeriesDisplay",
                 "ProductTypeDisplay",
                 "ShapeDisplay"
                If DescriptionClass IsNot Nothing Then
                    sTableSetting = DescriptionClass.AttrTableGroupSettings
                Else
                    sTableSetting = "8"
                End If
                ' The lookup is keyed by the value being replaced. For example, ProductTypeDisplay
                ' with OrigValue "Casement" looks up (sTableKey, "ProductTypeDisplay",
                ' "Casement").
                sAttr3 = OrigValue

            Case "DimensionName",
                 "DimensionAnswerName",
                 "DimensionAnswerDisplay",
                 "QuestionName",
                 "QuestionAnswerName",
                 "QuestionAnswerDisplay",
                 "GrilleAppName",
                 "GrillePatternName",
                 "MullTypes",
                 "DisplayFormat",
                 "QuestionPrefix",
                 "QuestionAnswerPrefix",
                 "QuestionSuffix",
                 "QuestionAnswerSuffix",
                 "IgnoreBlankAnswers",
                 "IgnoreQuestionVisibility",
                 "EndsLine",
                 "MullAnswerName",
                 "MullOptionDisplay"

                If DescriptionClass IsNot Nothing Then
                    sTableSetting = DescriptionClass.AttrTableOptionSettings
                Else
                    sTableSetting = "9"
                End If
                sAttr3 = OrigValue
            ' sTableSetting stays Nothing, Len(Nothing) is 0, so no lookup runs and OrigValue is
            ' returned unchanged.
            Case Else
                'don't need to alter setting at all - it isn't overridable
                'example OASIZE, ProductType, etc.
        End Select

        If Len(sTableSetting) > 0 Then
            'get the attribute value on table 11 - pass the tableID and Attributes to find
            sTempVal = Desc_LookupAttribute(SourceCommon, sAttr1, sAttr2, sAttr3, sTableSetting)

            'If a lookup fails the default value is "DO NOT USE"
            Select Case Field
                Case "IgnoreBlankAnswers"
                    'determine if modify (MULL quest) set to ignore blank answers
                    If sTempVal = "True" Then
                        ' sVal stays Nothing only when the lookup is empty or DO NOT USE. Any
                        ' other non-empty text, such as "False", still replaces sVal at the end of
                        ' the method.
                        sVal = "True"
                    Else
                        'must return nothing to indicate to the calling method you
                        'are NOT to ignore blank numeric MULL records
                        sVal = Nothing
                    End If
                Case "FractionTolerance"
                    'determine if EV value is valid fraction (EXAMINE the passed code for fraction tolerance from table 11)
                    'Tolerance resides on GROUP level table 11 record
                    'Code the DO NOT USE default on table 11 to populate the EV value in EID when the value IS defined
                    'This way you only have to 'declare' only when the value exists/is different
                    Dim found As Boolean = True
                    ' Spaces are removed before the check, so "1 / 16" is tested as "1/16". A
                    ' value with no "/" or one that will not convert is dropped, and OrigValue is
                    ' kept.
                    sTempVal = Replace(sTempVal, " ", "")
                    If InStr(sTempVal, "/") = 0 Then
                        found = False
                    Else
                        Try
                            If Not (IsNumeric(ConvertFractionToDecimal(sTempVal))) Then
                                found = False
                            End If
                        Catch ex As Exception
                            found = False
                        End Try
                    End If
                    If Not (found) Then
                        'if sTempVal is not numeric return nothing
                        sTempVal = Nothing
                    End If
                Case "DimensionAnswerDisplay",
                     "QuestionAnswerDisplay",
                     "QuestionPrefix",
                     "QuestionAnswerPrefix",
                     "QuestionSuffix",
                     "QuestionAnswerSuffix"
                    'NOTE full pre and post fixes used with question answer name and display (vsacommon code)
                    If Len(sTempVal) = 0 Then
                        sVal = Nothing
                    End If
                Case "DisplayFormat"
                    ' UCase(Nothing) gives "" in VB. A DO NOT USE value is cleared again further
                    ' down, so sVal keeps "Name and Answer" in both cases.
                    If Len(sTempVal) = 0 Or UCase(sTempVal) = "DO NOT USE" Then
                        sVal = "Name and Answer"
                    End If
                Case "EndsLine"
                    ' Boolean.ToString turns this into "True" or "False", so an empty or missing
                    ' lookup still gives the non-empty "False". EndsLine therefore always returns
                    ' one of those two words.
                    sTempVal = sTempVal.Trim.Equals("TRUE", StringComparison.OrdinalIgnoreCase).ToString
                Case Else
                    'Format Field
                    'Run attribute through the formatting process if required
            End Select

            ' The sentinel check ignores case. A cleared value falls through to the value held
            ' before the lookup.
            If UCase(sTempVal) = "DO NOT USE" Then sTempVal = Nothing

            If Len(sTempVal) > 0 Then sVal = sTempVal 'otherwise use the origvalue defined before the case statement
        End If

        Return sVal

    End Function

    Public Overridable Function Desc_OverrideValues(ByVal Field As String, _
                                                    ByVal OrigValue As String, _
                                                    ByVal DescGroup As clsDescriptionGroup, _
                                                    ByVal SourceCommon As VSACommon, _
                                                    Optional ByVal Source As Object = Nothing) As String
        ' Passing Nothing for the description class forces the default tables 7, 8 and 9, with the
        ' group's HeaderBackEndName as Attr1. DescGroup must not be Nothing.
        Return Desc_OverrideValues(Field, OrigValue, DescGroup.HeaderBackEndName, Nothing, SourceCommon, Source)
    End Function

End Class
