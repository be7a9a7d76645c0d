Imports System.Text.RegularExpressions
Imports WeltaRia
Imports WeltaRia.CommonLibrary
Imports WeltaRia.PKLibrary.QuestionFiltering

Partial Public Class WindowQuestionFiltering_Service
    Inherits VSAPKLibrary

    ''' <summary>
    ''' Copy all current values for questions in SourceWindow and then lock the
    ''' matching questions in all service windows. Only one window set or
    ''' service door is saved in an order so only one smart and regular question
    ''' group name should be passed in to save changes to service doors.
    ''' </summary>
    ''' <param name="SourceWindow"></param>
    ''' <param name="strQuestionGroupName"></param>
    ''' <param name="strQuestionName"></param>
    Public Sub LockServiceQuestions(ByVal SourceWindow As Window, ByRef strQuestionGroupName As String, ByRef strQuestionName As String)
        ' Windows with no ParentCommon are left untouched, and no value is read or copied.
        If (SourceWindow.ParentCommon Is Nothing) Then Exit Sub

        Dim strCurrentSourceStringValue As String = ""
        ' Numeric answers are carried as Single, so a copied value takes Single precision.
        Dim intCurrentSourceNumericValue As Single = 0
        Dim bFirstPass As Boolean = False
        Dim bLastPass As Boolean = False

        'Get answer from source window
        If Not SourceWindow.ParentWindowset.ParentWindowGroup.mullWindowGroups Is Nothing Then
            ' Windows are visited in group order. The value is read from the first window that has
            ' the question, which need not be SourceWindow.
            For Each oMWG As MullWindowGroups In SourceWindow.ParentWindowset.ParentWindowGroup.mullWindowGroups
                For Each oSW As Window In oMWG.Windows
                    If Not oSW.QuestionGroups(strQuestionGroupName) Is Nothing AndAlso Not oSW.QuestionGroups(strQuestionGroupName).Questions(strQuestionName) Is Nothing Then
                        With oSW.QuestionGroups(strQuestionGroupName).Questions(strQuestionName)
                            If Not bFirstPass Then
                                'Get information from source
                                Select Case .QuestionType
                                    Case QuestionTypes.SmartQuestion, QuestionTypes.ChoiceQuestion
                                        strCurrentSourceStringValue = CSSharedFunctions.GetQuestionCurrentBackEndValue(oSW, strQuestionGroupName, strQuestionName, True, "")
                                    Case QuestionTypes.StringQuestion
                                        strCurrentSourceStringValue = .CurrentStringValue
                                    Case QuestionTypes.NumericQuestion
                                        intCurrentSourceNumericValue = .CurrentFloatValue
                                End Select

                                'Lock this question
                                If (oSW Is SourceWindow) Then
                                    .CommonLocked = CommonLock.CommonLockManual
                                    bLastPass = True
                                End If

                                'Set first pass to true so we don't overwrite the answer that was just copied to another window
                                bFirstPass = True

                            Else
                                'Set answer from information from source
                                If bFirstPass And (oSW Is SourceWindow) Then
                                    ' Hidden questions are left alone. An empty choice or smart
                                    ' answer is not copied, but an empty string or a zero numeric
                                    ' value is.
                                    If .Visible And Not (((.QuestionType = QuestionTypes.ChoiceQuestion) Or (.QuestionType = QuestionTypes.SmartQuestion)) And strCurrentSourceStringValue = "") Then
                                        'Set visible questions with answers
                                        Select Case .QuestionType
                                            Case QuestionTypes.SmartQuestion, QuestionTypes.ChoiceQuestion
                                                .SetCurrentAnswer(strCurrentSourceStringValue)
                                            Case QuestionTypes.StringQuestion
                                                .CurrentStringValue = strCurrentSourceStringValue
                                            Case QuestionTypes.NumericQuestion
                                                .CurrentFloatValue = intCurrentSourceNumericValue
                                        End Select

                                        'Lock the question if the new answer is not "" or there is no answer because this is a string or numeric question
                                        .Locked = True
                                        .CommonLocked = CommonLock.CommonLockAutomatic
                                    End If
                                    ' The walk ends once SourceWindow is reached, whether or not a
                                    ' value was set.
                                    bLastPass = True
                                End If
                            End If
                        End With
                    Else        'Question doesn't exist in this window. Get out.
                        ' One window lacking the group or question ends the whole walk, even
                        ' before SourceWindow is reached.
                        Exit Sub
                    End If
                    If bLastPass Then Exit For
                Next
                If bLastPass Then Exit For
            Next
        End If
    End Sub


    ''' <summary>
    ''' Validates that currentanswer is on the filtered answers list
    ''' </summary>
    ''' <param name="oQ"></param>
    ''' <param name="SourceWindow"></param>
    Private Sub ValidateCurrentQuestion(ByRef oQ As Question, Optional ByVal SourceWindow As Window = Nothing)
        If Not (oQ Is Nothing) Then
            Dim CurAnswer As Answer = oQ.CurrentAnswer
            SharedLibrary.QnAHelpers.ValidateCurrentAnswerShared(oQ, SharedLibrary.IsNomenclatureBrand(Me))
            SharedLibrary.QnAHelpers.ApplyStandardFiltering(oQ, Nothing)

            'Dynamic defaulting
            If Not SourceWindow Is Nothing AndAlso CSSharedFunctions.DynamicDefaulting_IsAnsweredByValid(oQ, SourceWindow) Then
                ' For every other question, or when a condition fails, an empty default is still
                ' passed to DynamicDefaulting_SetDynamicDefault.
                Dim strDefaultAnswer As String = ""
                Select Case oQ.BackendName
                    Case "Glass Drawing#"
                        If CSSharedFunctions.DynamicDefaulting_IsDynamicDefaultingAllowed(oQ, SourceWindow, 0) Then
                            If CSSharedFunctions.CC_IsCornerSection(SourceWindow) Then
                                If CSSharedFunctions.CC_IsMultiSlide(SourceWindow) Then
                                    ' The check is a case-sensitive substring test on
                                    ' VisualIndicator.
                                    If Not SourceWindow.VisualIndicator Is Nothing AndAlso SourceWindow.VisualIndicator.Contains("Panel 2") Then
                                        If CSSharedFunctions.CC_IsVistaLuxe(SourceWindow) Then
                                            strDefaultAnswer = "GS266"
                                        Else
                                            strDefaultAnswer = "GS246"
                                        End If
                                    End If
                                End If
                            End If
                        End If
                End Select

                CSSharedFunctions.DynamicDefaulting_SetDynamicDefault(oQ, strDefaultAnswer)
            End If
        End If
    End Sub

    Private Sub FillAttributeDataset(ByVal strSQL As String, ByRef oDT As DataTable)
        Dim bFetchDataInDB As Boolean = True

        ' Cached results are keyed by the exact SQL text, so queries that differ only in spacing
        ' or case are cached separately.
        Dim oAttrDS As Object = GetDataSet(strSQL)

        If Not IsNothing(oAttrDS) Then
            Try
                'At this point, you've got a dataset, send it back
                oDT = CType(oAttrDS, DataTable)

                bFetchDataInDB = False
            Catch ex As Exception

            End Try
        End If

        If bFetchDataInDB Then
            Dim PKDA As New PKDataAccess(Me)
            ' If the query returns no tables, oDT keeps whatever the caller passed in, and that
            ' table is what gets cached.
            Dim ds As DataSet = PKDA.ExecuteQuery(strSQL)
            If Not ds Is Nothing Then
                If ds.Tables.Count > 0 Then
                    oDT = ds.Tables(0)
                End If
            End If

            ' A cached Nothing is treated as a miss, so the query runs again on the next call.
            AddToPropertyBag(PropertyBag, strSQL, oDT)
        End If

    End Sub

    Private Function GetDataSet(ByVal Model As String) As Object
        GetDataSet = FindProperty(PropertyBag, Model)
    End Function
    Public Sub AddToPropertyBag(ByVal APropertyBag As Hashtable, ByVal Key As Object, ByVal Value As Object)
        'Updates a key in the passed hashtable if it exists.  Otherwise add it.
        If APropertyBag.Contains(Key) Then
            ' An existing key is overwritten rather than added again, because Hashtable.Add throws
            ' on a duplicate key.
            APropertyBag(Key) = Value
        Else
            APropertyBag.Add(Key, Value)
        End If
    End Sub

    Public Function FindProperty(ByVal APropertyBag As Hashtable, ByVal FindKey As Object) As Object
        Dim obj As Object = Nothing
        If Not IsNothing(APropertyBag) Then
            ' The Hashtable indexer returns Nothing for a missing key and does not throw.
            obj = APropertyBag(FindKey)
        End If

        FindProperty = obj
    End Function

End Class
