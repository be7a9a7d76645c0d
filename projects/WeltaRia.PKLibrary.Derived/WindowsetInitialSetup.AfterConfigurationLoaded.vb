' Copies window-set configuration during the configurator's lifecycle hooks and refills windows
' after configuration loads. After loading, any window set that has windows and a rough-opening
' top offset of -1 is flagged and its windows are refilled. Syncing runs in a fixed order.
' BeforeSyncWindowSetData sets the target's syncing flag, then either records the source set for a
' target with no windows or runs SyncWindowset. AfterSyncWindowSetData copies glass question
' values by position and then clears the flag. SyncWindowset copies helper strings, answered-by
' links, glass options, approvals and entry-system answers, then marks the target's property bag.
Imports TormeVex

Partial Public Class WindowsetInitialSetup
    Inherits GeneratedScript_Defaulting

    ''' <summary>
    ''' Runs the base handling first, then checks only window sets that have at least one window.
    ''' Sets with no windows are skipped entirely, even if the dimension would match.
    ''' </summary>
    Public Overrides Sub AfterConfigurationLoaded(ByVal SourceCommon As AVSACommon)
        MyBase.AfterConfigurationLoaded(SourceCommon)

        Dim wset As Windowset
        Dim dim1 As Dimension

        For Each wset In SourceCommon.WindowSets
            If wset.Windows.Count > 0 Then

                dim1 = Nothing

                ' The lookup key is built from the enum member's name, giving
                ' "Structural_Rough_Opening Top Offset". A set without that dimension gets Nothing
                ' here and is left alone.
                dim1 = wset.Dimensions(String.Format("{0} {1} Offset", TipToTipTypes.Structural_Rough_Opening.ToString(), "Top"))

                If dim1 IsNot Nothing Then
                    If dim1.Value = -1.0F Then
                        ' The property-bag flag is written before FillWindowsWrap is called, and
                        ' only for sets whose offset is exactly -1.
                        SharedLibrary.SetPropertyBagItem(wset.PropertyBag, "AfterConfigurationLoadedHasRun", True)
                        wset.FillWindowsWrap()
                    End If
                End If

            End If
        Next
    End Sub

    ''' <summary>
    ''' Adds nothing beyond the base behaviour.
    ''' </summary>
    Public Overrides Sub AfterLayoutQuestionChange(ByVal windowset As AWindowset, ByVal question As Question, ByVal tempquestion As Question)
        MyBase.AfterLayoutQuestionChange(windowset, question, tempquestion)
    End Sub

    ''' <summary>
    ''' Pairs windows and then glass by position, and copies values of questions visible on both
    ''' sides. When the target has more items than the source, the extra ones reuse the source's
    ''' last item. For example, with 3 target windows and 2 source windows, iOffset 1, 2, 3 maps to
    ''' source index 0, 1, 1.
    ''' </summary>
    Public Overrides Sub AfterSyncWindowSetData(ByVal Params As WeltaRia.SyncWindowSetDataParameters)
        MyBase.AfterSyncWindowSetData(Params)
        ' Copying needs both sets, but the flag-clearing step after this block sits outside this
        ' check.
        If Params.TargetWindowset IsNot Nothing AndAlso Params.SourceWindowset IsNot Nothing Then
            Dim iOffset As Integer = 0
            Dim srcWindow As AWindow

            For Each trgtWindow As AWindow In Params.TargetWindowset.Windows
                iOffset += 1
                srcWindow = Nothing
                ' An empty source window list leaves srcWindow as Nothing, so that target window
                ' gets no glass copying.
                If Params.SourceWindowset.Windows.Count > 0 Then
                    If iOffset > Params.SourceWindowset.Windows.Count Then
                        srcWindow = Params.SourceWindowset.Windows(Params.SourceWindowset.Windows.Count - 1)
                    Else
                        srcWindow = Params.SourceWindowset.Windows(iOffset - 1)
                    End If
                End If


                If srcWindow IsNot Nothing Then
                    Dim iGOffset As Integer = 0
                    Dim shape As Glass

                    For Each trgtGlass As Glass In trgtWindow.glass
                        iGOffset += 1
                        shape = Nothing
                        ' Uses the same positional rule as the windows: beyond the source glass
                        ' count, the last source glass is reused.
                        If srcWindow.glass.Count > 0 Then
                            If iGOffset > srcWindow.glass.Count Then
                                shape = srcWindow.glass(srcWindow.glass.Count - 1)
                            Else
                                shape = srcWindow.glass(iGOffset - 1)
                            End If
                        End If


                        If shape IsNot Nothing Then

                            Dim trgtQ, srcQ As Question

                            ' Questions are matched by BackendName. The source question must be
                            ' visible, and the target question must exist and be visible. What is
                            ' copied depends on the target's QuestionType, and other types are
                            ' left untouched.
                            For Each srcQ In shape.Questions
                                If srcQ.Visible Then
                                    trgtQ = trgtGlass.Questions(srcQ.BackendName)

                                    If trgtQ IsNot Nothing Then
                                        If trgtQ.Visible Then
                                            Select Case trgtQ.QuestionType
                                                Case QuestionTypes.Numeric
                                                    trgtQ.CurrentFloatValue = srcQ.CurrentFloatValue
                                                Case QuestionTypes.Text
                                                    trgtQ.CurrentStringValue = srcQ.CurrentStringValue
                                                ' For choice questions, an answer is only copied
                                                ' when the source has one. The target keeps its own
                                                ' answer if it offers none with the same backend
                                                ' name.
                                                Case QuestionTypes.MultipleChoice, QuestionTypes.Light
                                                    If srcQ.CurrentAnswer IsNot Nothing Then
                                                        ' A source answer of "Custom Specify" on "Grille
                                                        ' Division Type" maps to the target's "Custom"
                                                        ' answer only when the two glass shapes differ in
                                                        ' width or height. When both sizes are equal, the
                                                        ' case falls through to the ordinary name match.
                                                        If trgtQ.BackendName = "Grille Division Type" AndAlso _
                                                        srcQ.CurrentAnswer.BackendName = "Custom Specify" AndAlso _
                                                        trgtQ.Answers("Custom") IsNot Nothing AndAlso Not (shape.Width = trgtGlass.Width And shape.Height = trgtGlass.Height) Then
                                                            trgtQ.CurrentAnswer = trgtQ.Answers("Custom")
                                                        ElseIf trgtQ.Answers(srcQ.CurrentAnswer.BackendName) IsNot Nothing Then
                                                            trgtQ.CurrentAnswer = trgtQ.Answers(srcQ.CurrentAnswer.BackendName)
                                                        End If
                                                    End If
                                            End Select
                                        End If
                                    End If
                                End If
                            Next
                        End If
                    Next
                End If
            Next
        End If

        ' Clears the syncing flag that BeforeSyncWindowSetData set, so the two hooks bracket the
        ' whole sync.
        CSSharedFunctions.SetConfiguratorIsSyncingWindowsetsFlag(False, Params.TargetWindowset.PropertyBag)
    End Sub

    ''' <summary>
    ''' Only delegates to the base check and returns its result unchanged.
    ''' </summary>
    Public Overrides Function BeforeApplyStackingPoints(ByVal Params As WeltaRia.BeforeApplyStackingPointsParameters) As Boolean
        Return MyBase.BeforeApplyStackingPoints(Params)
    End Function

    ''' <summary>
    ''' The syncing flag is raised before base handling so everything that follows sees the target
    ''' as syncing. A target with no windows cannot be synced yet. Instead, the source set is stored
    ''' in the target's property bag under the target ID plus a fixed suffix, and the method
    ''' returns.
    ''' </summary>
    Public Overrides Sub BeforeSyncWindowSetData(ByVal Params As WeltaRia.SyncWindowSetDataParameters)
        CSSharedFunctions.SetConfiguratorIsSyncingWindowsetsFlag(True, Params.TargetWindowset.PropertyBag)
        MyBase.BeforeSyncWindowSetData(Params)
        If Params.TargetWindowset.Windows.Count = 0 Then
            Dim propBag As Hashtable = Params.TargetWindowset.PropertyBag
            If propBag IsNot Nothing Then
                Dim key As String = Params.TargetWindowset.ID.ToString() & "Linked SourceWS by TargetWS for SyncWSData"
                ' Hashtable.Add throws on an existing key, so this check keeps the first source
                ' recorded for a target and ignores later ones.
                If Not propBag.Contains(key) Then
                    Dim value As AWindowset = Params.SourceWindowset
                    propBag.Add(key, value)
                End If
            End If
            Return
        End If

        SyncWindowset(Params.SourceWindowset, Params.TargetWindowset)

    End Sub

    ''' <summary>
    ''' Returns at once if either set is missing. The steps run in sequence: helper strings,
    ''' answered-by links, clearing the obsolete helper, glass options, approval resets,
    ''' entry-system answers, and finally the property-bag marker.
    ''' </summary>
    Private Sub SyncWindowset(ByVal SourceWindowset As AWindowset, ByVal TargetWindowset As AWindowset)
        If SourceWindowset Is Nothing Or TargetWindowset Is Nothing Then Return

        Dim oPropertyBag As Hashtable

        '' defect 1302
        Dim bHasGlassUnit As Boolean
        Dim srcGlassUnit As AWindow
        Dim srcGlassQuestionGroup As QuestionGroup
        Dim srcGlassQuestion As Question

        Dim tgtGlassUnit As AWindow
        Dim tgtGlassQuestionGroup As QuestionGroup
        Dim tgtGlassQuestion As Question

        Dim tgtAgainstStructureAnswer As Answer

        Dim iSrcPanels As Integer = 0
        Dim iTgtPanels As Integer = 0
        Dim strHelper2 As String = ""

        ' Each helper follows the same pattern. The first source window whose "Unit" group holds a
        ' non-empty value supplies it. It is written only into target windows where that question
        ' is still empty, so values already on the target are kept.
        For Each windowObject As AWindow In SourceWindowset.Windows
            Dim qGroup As QuestionGroup = windowObject.QuestionGroups.Item("Unit")

            If qGroup IsNot Nothing Then
                Dim qHelper2 As Question = qGroup.Questions.Item("Dynamic Defaulting Helper 2")

                If qHelper2 IsNot Nothing AndAlso qHelper2.CurrentStringValue <> "" Then
                    strHelper2 = qHelper2.CurrentStringValue

                    Exit For
                End If
            End If
        Next

        If strHelper2 <> "" Then
            For Each windowObject As AWindow In TargetWindowset.Windows
                Dim qGroup As QuestionGroup = windowObject.QuestionGroups.Item("Unit")
                If qGroup IsNot Nothing Then
                    Dim qHelper2 As Question = qGroup.Questions.Item("Dynamic Defaulting Helper 2")

                    If qHelper2 IsNot Nothing AndAlso qHelper2.CurrentStringValue = "" Then
                        qHelper2.CurrentStringValue = strHelper2
                    End If
                End If
            Next
        End If

        ' Resetting here means an empty search for the next helper leaves the target untouched,
        ' rather than writing the previous helper's value.
        strHelper2 = ""

        For Each windowObject As AWindow In SourceWindowset.Windows
            Dim qGroup As QuestionGroup = windowObject.QuestionGroups.Item("Unit")
            If qGroup IsNot Nothing Then
                Dim qHelper As Question = qGroup.Questions.Item("Dynamic Defaulting Helper")

                If qHelper IsNot Nothing AndAlso qHelper.CurrentStringValue <> "" Then
                    strHelper2 = qHelper.CurrentStringValue

                    Exit For
                End If
            End If
        Next

        If strHelper2 <> "" Then
            For Each windowObject As AWindow In TargetWindowset.Windows
                Dim qGroup As QuestionGroup = windowObject.QuestionGroups.Item("Unit")
                If qGroup IsNot Nothing Then
                    Dim qHelper As Question = qGroup.Questions.Item("Dynamic Defaulting Helper")

                    If qHelper IsNot Nothing AndAlso qHelper.CurrentStringValue = "" Then
                        qHelper.CurrentStringValue = strHelper2
                    End If
                End If
            Next
        End If

        strHelper2 = ""

        For Each windowObject As AWindow In SourceWindowset.Windows
            Dim qGroup As QuestionGroup = windowObject.QuestionGroups.Item("Unit")
            If qGroup IsNot Nothing Then
                Dim qTranslateHelper As Question = qGroup.Questions.Item("Translate Helper")

                If qTranslateHelper IsNot Nothing AndAlso qTranslateHelper.CurrentStringValue <> "" Then
                    strHelper2 = qTranslateHelper.CurrentStringValue

                    Exit For
                End If
            End If
        Next

        If strHelper2 <> "" Then
            For Each windowObject As AWindow In TargetWindowset.Windows
                Dim qGroup As QuestionGroup = windowObject.QuestionGroups.Item("Unit")
                If qGroup IsNot Nothing Then
                    Dim qTranslateHelper As Question = qGroup.Questions.Item("Translate Helper")

                    If qTranslateHelper IsNot Nothing AndAlso qTranslateHelper.CurrentStringValue = "" Then
                        qTranslateHelper.CurrentStringValue = strHelper2
                    End If
                End If
            Next
        End If

        strHelper2 = ""

        For Each windowObject As AWindow In SourceWindowset.Windows
            Dim qGroup As QuestionGroup = windowObject.QuestionGroups.Item("Unit")
            If qGroup IsNot Nothing Then
                Dim qCatalogHelper As Question = qGroup.Questions.Item("Catalog Helper")

                If qCatalogHelper IsNot Nothing AndAlso qCatalogHelper.CurrentStringValue <> "" Then
                    strHelper2 = qCatalogHelper.CurrentStringValue

                    Exit For
                End If
            End If
        Next

        If strHelper2 <> "" Then
            For Each windowObject As AWindow In TargetWindowset.Windows
                Dim qGroup As QuestionGroup = windowObject.QuestionGroups.Item("Unit")
                If qGroup IsNot Nothing Then
                    Dim qCatalogHelper As Question = qGroup.Questions.Item("Catalog Helper")

                    If qCatalogHelper IsNot Nothing AndAlso qCatalogHelper.CurrentStringValue = "" Then
                        qCatalogHelper.CurrentStringValue = strHelper2
                    End If
                End If
            Next
        End If

        ' Every source window is paired with every target window, not by position. With 2 source
        ' and 3 target windows, SyncWindowset_SyncAnsweredBy runs 6 times.
        For Each srcWindow As AWindow In SourceWindowset.Windows
            For Each trgtWindow As AWindow In TargetWindowset.Windows
                SyncWindowset_SyncAnsweredBy(srcWindow, trgtWindow)
            Next
        Next

        For Each srcWindow As AWindow In SourceWindowset.Windows
            ' Uses the same all-pairs pairing for the "Glass" sub-units found under each window,
            ' so calls grow with the product of both sub-unit counts.
            For Each srcSubUnit As AWindow In CommonConstants.FindSubUnits(srcWindow, "Glass")
                For Each trgtWindow As AWindow In TargetWindowset.Windows
                    For Each trgtSubUnit As AWindow In CommonConstants.FindSubUnits(trgtWindow, "Glass")
                        SyncWindowset_SyncAnsweredBy(srcSubUnit, trgtSubUnit)
                    Next
                Next
            Next
        Next


        '
        ' Clear out Obsolete Component Profile Helper question value for Windows on Target Window Set
        '
        For Each trgtWindow As AWindow In TargetWindowset.Windows
            ' Target windows without the "Component Parts" group, without the question, or with an
            ' already empty value are skipped. Only a non-empty obsolete helper value is cleared.
            Dim trgtQgroup As QuestionGroup = trgtWindow.QuestionGroups("Component Parts")
            If trgtQgroup Is Nothing Then
                Continue For
            End If
            Dim trgtQuestionObsoleteHelper As Question = trgtQgroup.Questions("Component Profile - Obsolete Helper")
            If trgtQuestionObsoleteHelper Is Nothing Then
                Continue For
            End If
            If trgtQuestionObsoleteHelper.CurrentStringValue Is Nothing OrElse trgtQuestionObsoleteHelper.CurrentStringValue = "" Then
                Continue For
            End If
            trgtQuestionObsoleteHelper.CurrentStringValue = ""
        Next

        'defect 1469
        'Sync all glass options from the orginal line to the one being copied
        bHasGlassUnit = False

        ' Glass options come only from the first source glass unit whose "Glass" group has visible
        ' questions. Each of its visible, answered questions is applied to every target glass unit
        ' that has a question and answer with the same backend names.
        For Each srcWindow As AWindow In SourceWindowset.Windows
            For Each srcGlassUnit In CommonConstants.FindSubUnits(srcWindow, "Glass")
                srcGlassQuestionGroup = srcGlassUnit.QuestionGroups.Item("Glass")

                If srcGlassQuestionGroup IsNot Nothing Then
                    If srcGlassQuestionGroup.HasVisibleQuestions = True Then
                        bHasGlassUnit = True

                        For Each srcGlassQuestion In srcGlassQuestionGroup.Questions
                            If srcGlassQuestion.Visible = True AndAlso srcGlassQuestion.CurrentAnswer IsNot Nothing = True Then
                                For Each tgtWindow As AWindow In TargetWindowset.Windows
                                    For Each tgtGlassUnit In CommonConstants.FindSubUnits(tgtWindow, "Glass")
                                        tgtGlassQuestionGroup = tgtGlassUnit.QuestionGroups.Item("Glass")

                                        If tgtGlassQuestionGroup IsNot Nothing Then
                                            tgtGlassQuestion = tgtGlassQuestionGroup.Questions.Item(srcGlassQuestion.BackendName)

                                            If tgtGlassQuestion IsNot Nothing Then
                                                tgtAgainstStructureAnswer = tgtGlassQuestion.Answers(srcGlassQuestion.CurrentAnswerBackendName)

                                                ' The answer is reassigned only when the target does
                                                ' not already hold that same Answer object.
                                                If tgtAgainstStructureAnswer IsNot Nothing AndAlso tgtGlassQuestion.CurrentAnswer IsNot tgtAgainstStructureAnswer Then
                                                    tgtGlassQuestion.CurrentAnswer = tgtAgainstStructureAnswer
                                                End If


                                            End If
                                        End If

                                    Next
                                Next
                            End If
                        Next
                    End If
                End If

                ' Once a qualifying glass unit has been used, both loops stop, so later source
                ' glass units never override it.
                If bHasGlassUnit Then
                    Exit For
                End If
            Next

            If bHasGlassUnit Then Exit For
        Next


        'velocity defect 1681
        iSrcPanels = 0
        iTgtPanels = 0

        ' A set missing "Number of Panels Wide" keeps a count of 0, so two sets that both lack it
        ' compare as equal. CInt rounds half to even, so 2.5 becomes 2.
        If SourceWindowset.LayoutQuestions("Number of Panels Wide") IsNot Nothing Then
            iSrcPanels = CInt(SourceWindowset.LayoutQuestions("Number of Panels Wide").CurrentFloatValue)
        End If

        If TargetWindowset.LayoutQuestions("Number of Panels Wide") IsNot Nothing Then
            iTgtPanels = CInt(TargetWindowset.LayoutQuestions("Number of Panels Wide").CurrentFloatValue)
        End If

        ' Any difference in series, name, number wide, number high or panel count resets the
        ' size and mull approvals to "No". The answers are set on the target set's windows and
        ' their parent wrappings.
        If Not (SourceWindowset.SeriesName = TargetWindowset.SeriesName AndAlso SourceWindowset.Name = TargetWindowset.Name _
            AndAlso SourceWindowset.NumberWide = TargetWindowset.NumberWide AndAlso SourceWindowset.NumberHigh = TargetWindowset.NumberHigh _
            AndAlso iSrcPanels = iTgtPanels) Then
            ' A window with no parent wrapping only has its size approval reset, and missing
            ' groups or questions are skipped per window.
            For Each wndw As WeltaRia.AWindow In TargetWindowset.Windows
                Dim qgroup As QuestionGroup = wndw.QuestionGroups.Item("Internal Use")
                If Not qgroup Is Nothing Then
                    Dim qApproveSizeLimitation As Question = qgroup.Questions("Approve Size Limitations")
                    If Not qApproveSizeLimitation Is Nothing Then
                        qApproveSizeLimitation.SetCurrentAnswer("No")
                    End If
                End If
                Dim wrap As AVSAWrapping = wndw.ParentWrapping
                If Not wrap Is Nothing Then
                    qgroup = wrap.QuestionGroups.Item("Mull Assembly")
                    If Not qgroup Is Nothing Then
                        Dim qApproveMullLimitation As Question = qgroup.Questions.Item("Approve Mull Limitations")
                        If Not qApproveMullLimitation Is Nothing Then
                            qApproveMullLimitation.SetCurrentAnswer("No")
                        End If
                    End If
                End If
            Next
        End If


        ' Sash material and hinging are copied only when names match, panel counts and "Number
        ' Wide" values agree, and window counts are equal. Windows are then paired by index, for
        ' example 0-0, 1-1 and 2-2 for three windows. Only pairs where both windows are
        ' EntrySystem are touched.
        If SourceWindowset.Name = TargetWindowset.Name Then
            Dim iSrcNumberWide As Integer = 0
            Dim iTgtNumberWide As Integer = 0

            If SourceWindowset.LayoutQuestions("Number Wide") IsNot Nothing Then
                iSrcNumberWide = CInt(SourceWindowset.LayoutQuestions("Number Wide").CurrentFloatValue)
            End If

            If TargetWindowset.LayoutQuestions("Number Wide") IsNot Nothing Then
                iTgtNumberWide = CInt(TargetWindowset.LayoutQuestions("Number Wide").CurrentFloatValue)
            End If

            If iSrcPanels = iTgtPanels AndAlso iSrcNumberWide = iTgtNumberWide AndAlso SourceWindowset.Windows.Count = TargetWindowset.Windows.Count Then
                Dim iCount As Integer
                For iCount = 0 To SourceWindowset.Windows.Count - 1
                    If SourceWindowset.Windows.Item(iCount).BaseProductType = ProductTypes.EntrySystem And TargetWindowset.Windows.Item(iCount).BaseProductType = ProductTypes.EntrySystem Then
                        Dim sourceQgroup As QuestionGroup = SourceWindowset.Windows.Item(iCount).QuestionGroups.Item("Unit")
                        Dim targetQgroup As QuestionGroup = TargetWindowset.Windows.Item(iCount).QuestionGroups.Item("Unit")
                        If sourceQgroup IsNot Nothing AndAlso targetQgroup IsNot Nothing Then
                            Dim sourceQuestion As Question = sourceQgroup.Questions.Item("Sash Material")
                            Dim targetQuestion As Question = targetQgroup.Questions.Item("Sash Material")
                            ' An answer is copied only if the source has one and the target offers
                            ' an answer with the same backend name. Otherwise the target keeps its
                            ' current answer.
                            If sourceQuestion IsNot Nothing AndAlso targetQuestion IsNot Nothing AndAlso sourceQuestion.CurrentAnswer IsNot Nothing AndAlso _
                            targetQuestion.Answers.Item(sourceQuestion.CurrentAnswer.BackendName) IsNot Nothing Then
                                targetQuestion.CurrentAnswer = targetQuestion.Answers.Item(sourceQuestion.CurrentAnswer.BackendName)
                            End If

                            sourceQuestion = sourceQgroup.Questions.Item("Hinging")
                            targetQuestion = targetQgroup.Questions.Item("Hinging")
                            If sourceQuestion IsNot Nothing AndAlso targetQuestion IsNot Nothing AndAlso sourceQuestion.CurrentAnswer IsNot Nothing AndAlso _
                            targetQuestion.Answers.Item(sourceQuestion.CurrentAnswer.BackendName) IsNot Nothing Then
                                targetQuestion.CurrentAnswer = targetQuestion.Answers.Item(sourceQuestion.CurrentAnswer.BackendName)
                            End If
                        End If
                    End If
                Next
            End If
        End If

        ' Marks the target with True under its ID plus a fixed suffix. An existing key is left as
        ' it is, which keeps Add from failing on a duplicate.
        oPropertyBag = TargetWindowset.PropertyBag

        If oPropertyBag IsNot Nothing Then

            Dim strKey As String
            Dim bValue As Boolean

            'Attempting to set hash key for each target window set to a boolean of true indicating that synching is enabled
            strKey = TargetWindowset.ID.ToString() & " User Triggered PK205 SyncWindowset"

            If Not oPropertyBag.Contains(strKey) Then
                bValue = True
                oPropertyBag.Add(strKey, bValue)
            End If
        End If

    End Sub

End Class
