Option Strict Off
Option Explicit On

Imports System.Text
Imports WeltaRia
Imports System.Text.RegularExpressions
Imports System.Collections.Generic
Imports TormeVex

Partial Public Class NonCS_Description
    Inherits VSAPKLibrary

    'Virtual methods
    Public Overridable Function Desc_Question_AnswerDisplay(ByVal oQ As Question, ByVal SourceCommon As VSACommon, ByVal oTableKey As Object, ByVal DescriptionClass As clsDescription, Optional ByVal oG As QuestionGroup = Nothing) As String
        'returns a formatted string with question/dimension name and the answer (or blank if the 'IgnoreBlankAnswers' question attribute is populated)
        Dim strReturnVal As String = Nothing
        'NOTES:
        '------------
        'see if you want to return formatted value for question name and answer from existing attribute settings defined in the source .mdb vsa file, 
        'or override here in this procedure
        'Question Attributes (sql databases):
        'IgnoreBlankAnswers
        '-Formatting:
        'DisplayFormat (Name Only, Answer Only, Name and Answer)
        'QuestionPrefix, QuestionSuffix

        Dim strAnswer As String
        Dim strQuestionName As String
        Dim strDisplayFormat As String
        Dim strTemp As String
        Dim strFormattedAnswer As String = Nothing
        Dim strQuestionAnswer As String
        'initialize vars
        strQuestionName = Nothing
        strAnswer = Nothing

        'set the value of strAnswer per the question type
        strQuestionName = oQ.DisplayName
        ' Resolves the raw answer text by question type. Types not listed leave the answer
        ' Nothing. A combo box with no selection falls back to the float value. In every branch
        ' strFormattedAnswer gets the same text as strAnswer.
        Select Case oQ.QuestionType
            Case QuestionTypes.Float
                strAnswer = oQ.CurrentFloatValue.ToString
                strFormattedAnswer = oQ.CurrentFloatValue.ToString
            Case QuestionTypes.Combo_Box
                If oQ.CurrentAnswer IsNot Nothing Then
                    If Len(oQ.CurrentAnswer.StringValue) > 0 Then
                        strAnswer = oQ.CurrentAnswer.StringValue
                        strFormattedAnswer = oQ.CurrentAnswer.StringValue
                    Else
                        strAnswer = oQ.CurrentAnswer.DisplayName
                        strFormattedAnswer = oQ.CurrentAnswer.DisplayName
                    End If
                Else
                    'combo box is present, but no answer is selected
                    strAnswer = oQ.CurrentFloatValue.ToString
                    strFormattedAnswer = oQ.CurrentFloatValue.ToString
                End If
            Case QuestionTypes.String
                strAnswer = oQ.CurrentStringValue
                strFormattedAnswer = oQ.CurrentStringValue
            Case QuestionTypes.Yes_No
                If oQ.CurrentAnswer IsNot Nothing Then
                    strAnswer = oQ.CurrentStringValue
                    strFormattedAnswer = oQ.CurrentStringValue
                End If
        End Select

        ' The group-keyed override path is used only when DescriptionClass is Nothing and the key
        ' really is a clsDescriptionGroup. Otherwise oTableKey is used through ToString, so it
        ' must not be Nothing.
        Dim blnIsDescriptionGroup As Boolean = (DescriptionClass Is Nothing And TypeOf (oTableKey) Is clsDescriptionGroup)
        Dim DescGroup As clsDescriptionGroup = Nothing
        If blnIsDescriptionGroup Then DescGroup = CType(oTableKey, clsDescriptionGroup)
        ' This default is compared after UCase, so it matches DISPLAY_FORMAT_KEY_AND_VALUE. Stored
        ' format values are matched without regard to case.
        strDisplayFormat = "Name and Answer"
        If blnIsDescriptionGroup Then
            strDisplayFormat = Desc_OverrideValues("DisplayFormat", strQuestionName, DescGroup, SourceCommon, Nothing)
        Else
            strDisplayFormat = Desc_OverrideValues("DisplayFormat", strQuestionName, oTableKey.ToString, DescriptionClass, SourceCommon, Nothing)
        End If

        '*****************************************************************
        'START WITH 'FORMATTED ANSWER DISPLAY' FROM .MDB, OVERRIDE HERE IF NECESSARY (EX: 'IF ANSWER IS X, THEN THE OUTPUT SHOULD BE Y').  
        'This is checked first, IGNOREBLANKANSWERS has no applicability if this is populated.
        strQuestionAnswer = Nothing
        strTemp = Nothing
        If blnIsDescriptionGroup Then
            ' The whole-line override is keyed by "name:answer", for example "Color:White". When
            ' it returns text, the display format, prefix, suffix and IgnoreBlankAnswers steps are
            ' all skipped.
            strQuestionAnswer = Desc_OverrideValues("QuestionAnswerDisplay", strQuestionName & ":" & strAnswer, DescGroup, SourceCommon, Nothing)
        Else
            strQuestionAnswer = Desc_OverrideValues("QuestionAnswerDisplay", strQuestionName & ":" & strAnswer, oTableKey.ToString, DescriptionClass, SourceCommon, Nothing)
        End If
        If Len(strQuestionAnswer) = 0 Then
            'GET DISPLAY NAME STRING FROM PROPERTIES...
            Select Case UCase(strDisplayFormat)
                '*******************************
                'Name and Answer
                Case Is = DISPLAY_FORMAT_KEY_AND_VALUE
                    'default to ask variable name or display name
                    If blnIsDescriptionGroup Then
                        strTemp = Desc_OverrideValues("QuestionName", strQuestionName, DescGroup, SourceCommon, Nothing)
                    Else
                        strTemp = Desc_OverrideValues("QuestionName", strQuestionName, oTableKey.ToString, DescriptionClass, SourceCommon, Nothing)
                    End If
                    ' An override that returns its input unchanged means no override is set, so
                    ' the question's own display name is used.
                    If strQuestionName = strTemp Then
                        strQuestionAnswer = oQ.DisplayName
                    Else
                        strQuestionAnswer = strTemp
                    End If
                    ' This gives a line such as "Color = White".
                    strQuestionAnswer = strQuestionAnswer & KEY_VALUE_DELIMITER
                    'default for answer text field is just the answer text by itself
                    If blnIsDescriptionGroup Then
                        strTemp = Desc_OverrideValues("QuestionAnswerName", strAnswer, DescGroup, SourceCommon, Nothing)
                    Else
                        strTemp = Desc_OverrideValues("QuestionAnswerName", strAnswer, oTableKey.ToString, DescriptionClass, SourceCommon, Nothing)
                    End If

                    ' An answer override is detected the same way: a result equal to the raw
                    ' answer means none is set.
                    If strAnswer = strTemp Then
                        strQuestionAnswer = strQuestionAnswer & strFormattedAnswer
                    Else
                        strQuestionAnswer = strQuestionAnswer & strTemp
                    End If

                    '*******************************
                    'Name
                Case Is = DISPLAY_FORMAT_KEY_ONLY
                    'default to ask variable name or display name
                    If blnIsDescriptionGroup Then
                        strTemp = Desc_OverrideValues("QuestionName", strQuestionName, DescGroup, SourceCommon, Nothing)
                    Else
                        strTemp = Desc_OverrideValues("QuestionName", strQuestionName, oTableKey.ToString, DescriptionClass, SourceCommon, Nothing)
                    End If
                    If strQuestionName = strTemp Then
                        strQuestionAnswer = oQ.DisplayName
                    Else
                        strQuestionAnswer = strTemp
                    End If

                    '*******************************
                    'Answer
                Case Is = DISPLAY_FORMAT_VALUE_ONLY
                    'default for answer text field is just the answer text by itself
                    If blnIsDescriptionGroup Then
                        strTemp = Desc_OverrideValues("QuestionAnswerName", strAnswer, DescGroup, SourceCommon, Nothing)
                    Else
                        strTemp = Desc_OverrideValues("QuestionAnswerName", strAnswer, oTableKey.ToString, DescriptionClass, SourceCommon, Nothing)
                    End If

                    If strAnswer = strTemp Then
                        strQuestionAnswer = strFormattedAnswer
                    Else
                        strQuestionAnswer = strTemp
                    End If

            End Select

            'add prefix and suffix
            Dim strPrefix As String = Nothing
            If blnIsDescriptionGroup Then
                strPrefix = Desc_OverrideValues("QuestionPrefix", strQuestionName, DescGroup, SourceCommon, Nothing)
            Else
                strPrefix = Desc_OverrideValues("QuestionPrefix", strQuestionName, oTableKey.ToString, DescriptionClass, SourceCommon, Nothing)
            End If
            ' A prefix keyed by question name wins. The answer-specific prefix, keyed by
            ' "name:answer", is consulted only when the name-keyed one is empty.
            If Len(strPrefix) <= 0 Then
                If blnIsDescriptionGroup Then
                    strPrefix = Desc_OverrideValues("QuestionAnswerPrefix", strQuestionName & ":" & strAnswer, DescGroup, SourceCommon, Nothing)
                Else
                    strPrefix = Desc_OverrideValues("QuestionAnswerPrefix", strQuestionName & ":" & strAnswer, oTableKey.ToString, DescriptionClass, SourceCommon, Nothing)
                End If
            End If
            Dim strSuffix As String = Nothing
            If blnIsDescriptionGroup Then
                strSuffix = Desc_OverrideValues("QuestionSuffix", strQuestionName, DescGroup, SourceCommon, Nothing)
            Else
                strSuffix = Desc_OverrideValues("QuestionSuffix", strQuestionName, oTableKey.ToString, DescriptionClass, SourceCommon, Nothing)
            End If
            ' The suffix follows the same rule: the name-keyed value first, then the "name:answer"
            ' value.
            If Len(strSuffix) <= 0 Then
                If blnIsDescriptionGroup Then
                    strSuffix = Desc_OverrideValues("QuestionAnswerSuffix", strQuestionName & ":" & strAnswer, DescGroup, SourceCommon, Nothing)
                Else
                    strSuffix = Desc_OverrideValues("QuestionAnswerSuffix", strQuestionName & ":" & strAnswer, oTableKey.ToString, DescriptionClass, SourceCommon, Nothing)
                End If
            End If
            ' Prefix and suffix are joined with one space. For example, prefix "Std" gives "Std
            ' Color = White".
            If Len(strPrefix) > 0 Then strQuestionAnswer = strPrefix & " " & strQuestionAnswer
            If Len(strSuffix) > 0 Then strQuestionAnswer = strQuestionAnswer & " " & strSuffix

            'check to see if blank answers should be suppressed (default)
            Dim IgnoreBlank As String
            IgnoreBlank = ""
            If blnIsDescriptionGroup Then
                IgnoreBlank = Desc_OverrideValues("IgnoreBlankAnswers", strQuestionName, DescGroup, SourceCommon, Nothing)
            Else
                IgnoreBlank = Desc_OverrideValues("IgnoreBlankAnswers", strQuestionName, oTableKey.ToString, DescriptionClass, SourceCommon, Nothing)
            End If
            ' Only the raw answer is tested, after the prefix and suffix are added. Any non-empty
            ' IgnoreBlankAnswers value suppresses the whole line, whatever its text.
            If Len(strAnswer) = 0 Then
                'no answer is present for the question, check for suppression
                If Len(IgnoreBlank) > 0 Then strQuestionAnswer = Nothing
            End If
        End If
        'question set to not display
        If InStr(strQuestionAnswer, "!") > 0 Then strQuestionAnswer = Nothing

        strReturnVal = strQuestionAnswer

        Desc_Question_AnswerDisplay = strReturnVal
    End Function
    ''' <summary>
    ''' Passes Nothing as DescriptionClass, so the main overload always takes the group-keyed
    ''' override path.
    ''' </summary>
    Public Overridable Function Desc_Question_AnswerDisplay(ByVal oQ As Question, ByVal SourceCommon As VSACommon, ByVal DescGroup As clsDescriptionGroup, Optional ByVal oG As QuestionGroup = Nothing) As String
        Return Desc_Question_AnswerDisplay(oQ, SourceCommon, DescGroup, Nothing, oG)
    End Function
    Public Overridable Function Desc_Dimension_AnswerDisplay(ByVal oD As Dimension, ByVal SourceCommon As VSACommon, ByVal oTableKey As Object, ByVal DescriptionClass As clsDescription) As String
        'returns a formatted string with question/dimension name and the answer
        Dim strReturnVal As String = Nothing
        'NOTES:
        '------------
        'see if you want to return formatted value for dimension name and answer from existing attribute settings defined in the source .mdb vsa file, 
        'or override here in this procedure
        '-Formatting:
        'DisplayFormat (Name Only, Answer Only, Name and Answer)
        'ReportAsDecimal, RoundDimensions, FractionTolerance

        Dim strAnswer As String
        Dim strQuestionName As String
        Dim strTemp As String
        Dim strFormattedAnswer As String = Nothing
        Dim strQuestionAnswer As String
        'initialize vars
        strQuestionName = Nothing
        strAnswer = Nothing

        'set the value of strAnswer per the question type
        strQuestionName = oD.DisplayName
        ' This is like the question version, with two differences. Yes/No uses the answer's
        ' DisplayName, and String type is not handled, so its answer stays Nothing.
        Select Case oD.QuestionType
            Case QuestionTypes.Float
                strAnswer = oD.Value.ToString
                strFormattedAnswer = oD.Value.ToString
            Case QuestionTypes.Combo_Box
                If oD.CurrentAnswer IsNot Nothing Then
                    If Len(oD.CurrentAnswer.StringValue) > 0 Then
                        strAnswer = oD.CurrentAnswer.StringValue
                        strFormattedAnswer = oD.CurrentAnswer.StringValue
                    Else
                        strAnswer = oD.CurrentAnswer.DisplayName
                        strFormattedAnswer = oD.CurrentAnswer.DisplayName
                    End If
                Else
                    'combo box is present, but no answer is selected
                    strAnswer = oD.Value.ToString
                    strFormattedAnswer = oD.Value.ToString
                End If
            Case QuestionTypes.Yes_No
                If oD.CurrentAnswer IsNot Nothing Then
                    strAnswer = oD.CurrentAnswer.DisplayName
                    strFormattedAnswer = oD.CurrentAnswer.DisplayName
                End If
        End Select

        ' The same override path selection as the question method applies. oTableKey must be set
        ' when DescriptionClass is given.
        Dim blnIsDescriptionGroup As Boolean = (DescriptionClass Is Nothing And TypeOf (oTableKey) Is clsDescriptionGroup)
        Dim DescGroup As clsDescriptionGroup = Nothing
        If blnIsDescriptionGroup Then DescGroup = CType(oTableKey, clsDescriptionGroup)
        Dim strDisplayName As String = "Name and Answer"
        If blnIsDescriptionGroup Then
            strDisplayName = Desc_OverrideValues("DisplayFormat", strQuestionName, DescGroup, SourceCommon, Nothing)
        Else
            strDisplayName = Desc_OverrideValues("DisplayFormat", strQuestionName, oTableKey.ToString, DescriptionClass, SourceCommon, Nothing)
        End If


        'added to allow to report dimensions as decimal
        Dim blnReportAsDecimal As Boolean = True
        ' ReportAsDecimal defaults to True and RoundDimensions to False. With no settings, a
        ' numeric value is shown unchanged.
        If blnIsDescriptionGroup Then
            blnReportAsDecimal = Desc_OverrideSettings("ReportAsDecimal", blnReportAsDecimal, DescGroup, SourceCommon)
        Else
            blnReportAsDecimal = Desc_OverrideSettings("ReportAsDecimal", blnReportAsDecimal, oTableKey.ToString, DescriptionClass, SourceCommon)
        End If

        'added to allow to round dimensions
        Dim blnRoundDimensions As Boolean = False
        If blnIsDescriptionGroup Then
            blnRoundDimensions = Desc_OverrideSettings("RoundDimensions", blnRoundDimensions, DescGroup, SourceCommon)
        Else
            blnRoundDimensions = Desc_OverrideSettings("RoundDimensions", blnRoundDimensions, oTableKey.ToString, DescriptionClass, SourceCommon)
        End If

        ' The default tolerance of 1/64 is 0.015625. If the setting does not convert to a number,
        ' the tolerance stays 0.
        Dim strFractionDisplay As String = "1/64"
        If blnIsDescriptionGroup Then
            strFractionDisplay = Desc_OverrideValues("FractionTolerance", strFractionDisplay, DescGroup, SourceCommon, Nothing)
        Else
            strFractionDisplay = Desc_OverrideValues("FractionTolerance", strFractionDisplay, oTableKey.ToString, DescriptionClass, SourceCommon, Nothing)
        End If
        Dim sngNearestFraction As Single = 0
        If IsNumeric(GeneralMath.ConvertFractionToDecimal(strFractionDisplay)) Then
            sngNearestFraction = GeneralMath.ConvertFractionToDecimal(strFractionDisplay)
        End If

        strQuestionAnswer = Nothing
        strTemp = Nothing
        Dim strTemp2 As String = Nothing

        'GET DISPLAY NAME STRING FROM PROPERTIES...
        Select Case UCase(strDisplayName)
            '*******************************
            'Name and Answer
            Case Is = DISPLAY_FORMAT_KEY_AND_VALUE
                'START WITH 'FORMATTED ANSWER DISPLAY' FROM .MDB, OVERRIDE HERE IF NECESSARY (EX: 'IF ANSWER IS X, THEN THE OUTPUT SHOULD BE Y').  
                If blnIsDescriptionGroup Then
                    ' Unlike questions, the "name:answer" display override is consulted only in
                    ' Name and Answer format. Dimensions get no prefix, suffix or blank
                    ' suppression.
                    strQuestionAnswer = Desc_OverrideValues("DimensionAnswerDisplay", strQuestionName & ":" & strAnswer, DescGroup, SourceCommon, Nothing)
                Else
                    strQuestionAnswer = Desc_OverrideValues("DimensionAnswerDisplay", strQuestionName & ":" & strAnswer, oTableKey.ToString, DescriptionClass, SourceCommon, Nothing)
                End If

                If Len(strQuestionAnswer) = 0 Then
                    'default to ask variable name or display name
                    If blnIsDescriptionGroup Then
                        strTemp = Desc_OverrideValues("DimensionName", strQuestionName, DescGroup, SourceCommon, Nothing)
                    Else
                        strTemp = Desc_OverrideValues("DimensionName", strQuestionName, oTableKey.ToString, DescriptionClass, SourceCommon, Nothing)
                    End If
                    If strQuestionName = strTemp Then
                        strQuestionAnswer = oD.DisplayName
                    Else
                        strQuestionAnswer = strTemp
                    End If
                    strQuestionAnswer = strQuestionAnswer & KEY_VALUE_DELIMITER
                    'default for answer text field is just the answer text by itself
                    If blnIsDescriptionGroup Then
                        strTemp = Desc_OverrideValues("DimensionAnswerName", strAnswer, DescGroup, SourceCommon, Nothing)
                    Else
                        strTemp = Desc_OverrideValues("DimensionAnswerName", strAnswer, oTableKey.ToString, DescriptionClass, SourceCommon, Nothing)
                    End If

                    strTemp2 = String.Empty
                    If strAnswer = strTemp Then
                        strTemp2 = strFormattedAnswer
                    Else
                        strTemp2 = strTemp
                    End If

                    'Apply fractions/decimals here
                    If IsNumeric(strTemp2) AndAlso strTemp2 <> "NaN" Then
                        'no need to convert if the value is reported as a Decimal
                        If blnReportAsDecimal Then
                            'Don't convert to fractions, round instead
                            If blnRoundDimensions Then
                                ' Rounding happens only when both the decimal and rounding
                                ' settings are on. The result goes back to text through ToString.
                                strTemp2 = SharedLibrary.MathHelpers.Round(CSng(strTemp2), sngNearestFraction, GeneralMath.RoundDirection.Nearest).ToString
                            End If
                        Else 'need to convert the dimension value to Fraction
                            ' When ReportAsDecimal is off, a numeric value is always shown as a
                            ' fraction, whatever RoundDimensions says.
                            strTemp2 = GeneralMath.ConvertDecimalToFraction(CSng(strTemp2), sngNearestFraction, GeneralMath.RoundDirection.Nearest)
                        End If
                    End If

                    strQuestionAnswer = strQuestionAnswer & strTemp2
                End If

                '*******************************
                'Name
            Case Is = DISPLAY_FORMAT_KEY_ONLY
                'default to ask variable name or display name
                If blnIsDescriptionGroup Then
                    strTemp = Desc_OverrideValues("DimensionName", strQuestionName, DescGroup, SourceCommon, Nothing)
                Else
                    strTemp = Desc_OverrideValues("DimensionName", strQuestionName, oTableKey.ToString, DescriptionClass, SourceCommon, Nothing)
                End If
                If strQuestionName = strTemp Then
                    strQuestionAnswer = oD.DisplayName
                Else
                    strQuestionAnswer = strTemp
                End If

                '*******************************
                'Answer
            Case Is = DISPLAY_FORMAT_VALUE_ONLY
                'default for answer text field is just the answer text by itself
                If blnIsDescriptionGroup Then
                    strTemp = Desc_OverrideValues("DimensionAnswerName", strAnswer, DescGroup, SourceCommon, Nothing)
                Else
                    strTemp = Desc_OverrideValues("DimensionAnswerName", strAnswer, oTableKey.ToString, DescriptionClass, SourceCommon, Nothing)
                End If

                strTemp2 = String.Empty
                If strAnswer = strTemp Then
                    strTemp2 = strFormattedAnswer
                Else
                    strTemp2 = strTemp
                End If

                'Apply fractions/decimals here
                If IsNumeric(strTemp2) AndAlso strTemp2 <> "NaN" Then
                    'no need to convert if the value is reported as a Decimal
                    If blnReportAsDecimal Then
                        If blnRoundDimensions Then
                            strTemp2 = SharedLibrary.MathHelpers.Round(CSng(strTemp2), sngNearestFraction, GeneralMath.RoundDirection.Nearest).ToString
                        End If
                    Else 'need to convert the dimension value to Fraction
                        strTemp2 = GeneralMath.ConvertDecimalToFraction(CSng(strTemp2), sngNearestFraction, GeneralMath.RoundDirection.Nearest)
                    End If
                End If
                strQuestionAnswer = strTemp2


        End Select

        'question set to not display
        If InStr(strQuestionAnswer, "!") > 0 Then strQuestionAnswer = Nothing

        strReturnVal = strQuestionAnswer

        Desc_Dimension_AnswerDisplay = strReturnVal
    End Function
    ''' <summary>
    ''' Passes Nothing as DescriptionClass, so the group-keyed override path is used.
    ''' </summary>
    Public Overridable Function Desc_Dimension_AnswerDisplay(ByVal oD As Dimension, ByVal SourceCommon As VSACommon, ByVal DescGroup As clsDescriptionGroup) As String
        Return Desc_Dimension_AnswerDisplay(oD, SourceCommon, DescGroup, Nothing)
    End Function
    ''' <summary>
    ''' These hooks return their input unchanged by default. Overrides must return the value to use,
    ''' not Nothing, unless the item is meant to be blank.
    ''' </summary>
    Public Overridable Function Desc_OverrideQuestionAnswerDisplay(ByVal OrigValue As String, ByVal SourceQuestion As Question, ByVal SourceQGroup As QuestionGroup, ByVal SourceCommon As VSACommon, Optional ByVal SourceWindow As Window = Nothing) As String
        'does nothing...
        'override this function to return an answer for a particular question name (for example, to suppress question answers in custom applications)
        Return OrigValue
    End Function
    Public Overridable Function Desc_GrilleBarLayout(ByVal StandardBarLayout As String, ByVal oGlass As Glass, ByVal ow As Window, ByVal sourcecommon As VSACommon) As String
        'does nothing...
        Return StandardBarLayout
    End Function
    Public Overridable Function Desc_NoGrillesDescription(ByVal NoGrillesDesc As String, ByVal oGlass As Glass, ByVal ow As Window, ByVal sourcecommon As VSACommon) As String
        'does nothing...
        Return NoGrillesDesc

    End Function
    Public Overridable Function Desc_SetRestrictedUnitsForDescription(ByVal DescriptionClass As clsDescription, ByVal SourceCommon As AVSACommon) As AVSACommon
        'Does nothing
        Return SourceCommon
    End Function
    Public Overridable Function Desc_OverrideDescriptionGroupText(ByVal strDescriptionGroupName As String, ByVal strStandardDescription As String, ByVal DescGroup As clsDescriptionGroup, ByVal SourceCommon As VSACommon) As String
        'need to override description to add prefix or custom text for a descriptiongroup

        Return strStandardDescription
    End Function
    Public Overridable Function Desc_OverrideDescriptionGroupOrder(ByVal strDescriptionGroupName As String, ByVal GroupOrder As Integer, ByVal DescGroup As clsDescriptionGroup, ByVal SourceCommon As VSACommon) As Integer
        'Override GroupOrder From Category
        'Checks the Category for the trim option for GroupOrder
        Dim strGroupOrder As String
        Dim tempGroupOrder As Integer

        ' Falls back to "N/A" when no GroupOrder attribute exists. That fails TryParse, so the
        ' incoming GroupOrder is kept.
        strGroupOrder = SourceCommon.LookupAttribute("8", strDescriptionGroupName, "GroupOrder", "N/A")

        'verifies that the value is an integer
        If Integer.TryParse(strGroupOrder, tempGroupOrder) Then GroupOrder = tempGroupOrder 'set new group order

        Return GroupOrder
    End Function
    Public Overridable Function Desc_OverrideDescriptionIndividualLine(ByVal strDescriptionGroupName As String, ByVal strLine As String, ByVal DescGroup As clsDescriptionGroup, ByVal SourceCommon As VSACommon) As String
        'return line 
        Return strLine
    End Function

    Public Overridable Function Desc_OverrideDescriptionProductSegment(ByVal SegmentName As String, ByVal OrigValue As String, ByVal SourceWindowSet As Windowset, ByVal SourceCommon As VSACommon) As String
        'Retrieves changes to the SourceWindowSet Description 
        Return OrigValue
    End Function
    Public Overridable Function Desc_OverrideQuestionGroupSubDescriptionIdentifier(ByVal SubDescID As String, ByVal oG As QuestionGroup, ByVal ParentObject As ParentObjectType, ByVal WindowCounter As Integer, ByVal SourceCommon As VSACommon, ByVal oW As Window, ByVal DictionaryList As Dictionary(Of String, clsDescriptionGroup)) As String
        'does nothing for default functionality
        Return SubDescID
    End Function
    ''' <summary>
    ''' Fills SubStringUniqueList from SubDescList. Entries with empty Desc are skipped. The list is
    ''' not cleared here, so entries from earlier calls stay.
    ''' </summary>
    Public Overridable Function Desc_RemoveDuplicates(ByVal SourceCommon As VSACommon, ByVal DescriptionClass As clsDescription, ByVal DescGroup As clsDescriptionGroup) As clsDescriptionGroup
        Dim mySubDescription As New clsSubDescription
        Dim intUnique As Integer = 0
        Dim strUnique As String

        'Merge unique substrings
        If DescGroup.SubDescList IsNot Nothing Then

            For Each mySubDescription In DescGroup.SubDescList

                If Len(mySubDescription.Desc) > 0 Then
                    'Duplicate Description Check
                    If DescGroup.RemoveDuplicates = False Then
                        ' With duplicate removal off, a running counter is appended to the key.
                        ' For example, two "Clear" lines become keys "Clear1" and "Clear2", so
                        ' both are kept.
                        intUnique += 1
                        strUnique = mySubDescription.Desc & CStr(intUnique)
                        DescGroup.SubStringUniqueList.Add(strUnique, mySubDescription)
                    Else
                        ' With duplicate removal on, the key is the text itself. A repeat adds ",
                        ' " and its ID to the first entry's Unique_IDs, for example "1, 3". That
                        ' first clsSubDescription object is modified in place.
                        If DescGroup.SubStringUniqueList.ContainsKey(mySubDescription.Desc) = True Then
                            DescGroup.SubStringUniqueList(mySubDescription.Desc).Unique_IDs = DescGroup.SubStringUniqueList(mySubDescription.Desc).Unique_IDs & ", " & mySubDescription.ID
                        Else
                            'create the new key
                            DescGroup.SubStringUniqueList.Add(mySubDescription.Desc, mySubDescription)
                        End If

                    End If
                End If

            Next

        End If

        Return DescGroup
    End Function
    Public Overridable Function Desc_FormatGroupDescription(ByVal SourceCommon As VSACommon, ByVal DescriptionClass As clsDescription, ByVal DescGroup As clsDescriptionGroup) As clsDescriptionGroup
        'This function formats the string for a SpecificGroup with the unique string.  This function is included in the default 'AssembleDescription' procedure, and should not be changed.
        Dim strLine As String = Nothing
        Dim strFinalDesc As String = Nothing

        Dim AddLocationPrefix As Boolean
        Dim strSub As String
        Dim strAccentCharacters As String

        '----------------------------------------------------------------------
        'create full group description from merged list
        For Each glassSubDescription As clsSubDescription In DescGroup.SubStringUniqueList.Values
            ' Each non-empty merged entry becomes one line, with lines joined by vbCrLf.
            If Len(glassSubDescription.Desc) > 0 Then
                If Len(strFinalDesc) > 0 Then strFinalDesc = strFinalDesc & vbCrLf

                AddLocationPrefix = True

                'Remember: 'Count' is the number of substrings, NOT the number of glasses in saved group
                If DescGroup.ShowLocationPrefix = False Then
                    AddLocationPrefix = False
                ElseIf Len(DescGroup.LocationPrefix) <= 0 Or Len(glassSubDescription.Unique_IDs) <= 0 Then
                    AddLocationPrefix = False
                ElseIf DescGroup.SubStringUniqueList.Count = 1 AndAlso DescGroup.ShowPrefixOnSingleEntry = False Then
                    AddLocationPrefix = False
                End If

                'get first line of description
                strLine = Nothing

                If AddLocationPrefix = True Then
                    ' Builds text such as "Item 1, 3: Clear" from LocationPrefix "Item" and
                    ' Unique_IDs "1, 3".
                    strSub = DescGroup.LocationPrefix & " " & glassSubDescription.Unique_IDs & ": "
                    strLine = strSub & glassSubDescription.Desc
                    ' With SplitLines on, every line inside a multi-line Desc gets the same "Item
                    ' 1, 3: " prefix, not just the first.
                    If DescGroup.SplitLines Then strLine = strLine.Replace(vbCrLf, vbCrLf & strSub)
                Else
                    strLine = strLine & glassSubDescription.Desc
                End If

                ' The per-line hook sees each line after the location prefix is added, keyed by
                ' HeaderBackEndName.
                strLine = Desc_OverrideDescriptionIndividualLine(DescGroup.HeaderBackEndName, strLine, DescGroup, SourceCommon)


                'now add the line to final desc
                strFinalDesc = strFinalDesc & strLine

            End If

        Next

        'add accent characters to group header
        strAccentCharacters = SECTION_HEADER_CHARS_DEFAULT

        'Overridden at the Group level
        If DescriptionClass IsNot Nothing AndAlso DescriptionClass.IsAdditionalDescription = True Then
            strAccentCharacters = Desc_OverrideValues("HeaderAccentCharacters", strAccentCharacters, DescGroup.HeaderBackEndName, DescriptionClass, SourceCommon, Nothing)

        Else
            '-----------------------------------------------------------------
            strAccentCharacters = Desc_OverrideValues("HeaderAccentCharacters", strAccentCharacters, DescGroup, SourceCommon, Nothing)
        End If

        'accent characters set to not display
        If InStr(strAccentCharacters, "!") > 0 Then strAccentCharacters = ""

        'add description group name
        If Len(strFinalDesc) > 0 Then
            ' The header is added only when there is at least one line. An empty group stays
            ' empty, so it is skipped later.
            If DescGroup.ShowHeaderName Then
                If Len(strFinalDesc) > 0 Then
                    ' This produces "*** Glass ***" followed by the lines. Trim removes the
                    ' leading space left when the accents are blank, and trailing spaces at the
                    ' end.
                    strFinalDesc = strAccentCharacters & " " & DescGroup.HeaderDisplayName & " " & strAccentCharacters & vbCrLf & strFinalDesc
                    strFinalDesc = Trim(strFinalDesc)
                End If
            End If
        End If
        ''----------------------------------------------------------------------


        'put new string for 'Specific group' into DescriptionGroup object

        DescGroup.FormattedGroupDescription = strFinalDesc
        ' The result is stored on DescGroup. The same object is returned, so callers may use
        ' either.
        strFinalDesc = Nothing

        Return DescGroup
    End Function
    Public Overridable Function Desc_AddCustomDescriptionGroups(ByVal SourceCommon As VSACommon, ByVal DescriptionClass As clsDescription, ByVal DescGroupList As List(Of clsDescriptionGroup)) As List(Of clsDescriptionGroup)
        'do nothing in native function
        Return DescGroupList
    End Function

    Public Overridable Function Desc_BuildLineItemDescription(ByVal SourceCommon As VSACommon, ByVal DescriptionClass As clsDescription) As clsDescription
        'this sub adds pre-built Group descriptions to the 'FullLineItemDescription'.
        '               This is the function that you customize to control exactly what you are looking for in your line item description.
        '               This procedure can essentially be rewritten to add your own 'lineitemdescription' for each unique product type.
        'Requirements for description group to add to line item description (requirements are checked in the sequence that they show below):
        '1. Description Group must not be blank
        '2. 'ShowDescGroup' setting (From Category Parameters-True or False)-allows you to suppress custom groups
        '-------------------------------------------------
        For Each clsDTemp As clsDescriptionGroup In DescriptionClass.DescGroupList
            Dim blnShowDescGroup As Boolean
            'set to true for all groups, adjust to false if group should be suppressed for this particular item
            blnShowDescGroup = True

            ' ShowDescGroup is looked up by the group's HeaderBackEndName. It defaults to True, so
            ' a group is hidden only by an explicit setting.
            blnShowDescGroup = Desc_OverrideSettings("ShowDescGroup", blnShowDescGroup, clsDTemp.HeaderBackEndName, DescriptionClass, SourceCommon)

            '-------------------------------------------------
            'Add group to description
            If Len(clsDTemp.FormattedGroupDescription) > 0 Then
                If blnShowDescGroup Then
                    Dim i As Integer
                    Dim intLinefeedCount As Integer
                    ' Line feeds go only between groups, never before the first text in
                    ' FullLineItemDescription.
                    If Len(DescriptionClass.FullLineItemDescription) > 0 Then
                        intLinefeedCount = 1

                        If DescriptionClass.IsAdditionalDescription = True Then
                            ' The LineFeedCount override must be integer text. Convert.ToInt32
                            ' throws a FormatException on other text.
                            intLinefeedCount = System.Convert.ToInt32(Desc_OverrideValues("LineFeedCount", intLinefeedCount.ToString, clsDTemp.HeaderBackEndName, DescriptionClass, SourceCommon, Nothing))
                        Else
                            intLinefeedCount = System.Convert.ToInt32(Desc_OverrideValues("LineFeedCount", intLinefeedCount.ToString, clsDTemp, SourceCommon, Nothing))

                        End If

                        If IsNumeric(intLinefeedCount) Then
                            'add line feeds
                            If clsDTemp.AddToLineItemShortDescription Then
                                ' A count of 0 or less adds no line feed, so the group is joined
                                ' directly.
                                For i = 1 To intLinefeedCount
                                    DescriptionClass.FullLineItemDescription &= vbCrLf
                                Next

                            End If
                        End If

                    End If

                    If clsDTemp.AddToLineItemShortDescription Then
                        DescriptionClass.FullLineItemDescription &= clsDTemp.FormattedGroupDescription
                    End If

                    '------------------------------------------------
                    'Add all formatted Description Groups to Final Description
                    '------------------------------------------------
                    SourceCommon.ExtraFields.Add(New TormeVex.NameValue.clsNameValue("Description_" & DescriptionClass.StoreTo & "_" & clsDTemp.HeaderBackEndName, clsDTemp.FormattedGroupDescription))

                End If

            End If
        Next

        ' DescriptionClass is changed in place and returned.
        Return DescriptionClass

    End Function
End Class
