' Copies linked answer selections between questions and fills derived helper and dimension
' questions for a wrapping of windows. After a question changes, an attribute looked up for its
' new answer may name another answer as "group::question::answer". That answer is selected and its
' own change logic runs in turn. A key set shared across these nested calls stops a chain from
' looping back on itself. The wrapping filter fills empty helper questions in each child window's
' "Estimate Form" group, then locks and sets the overall frame and rough-opening sizes from the
' combined shape that GetWrappingADP builds.
#Region "Imports statements"
Imports System.Drawing.Drawing2D

Imports WeltaRia.Unit
Imports WeltaRia.Drawing
#End Region

Partial Public Class PkTransformLogic
    Inherits GeneratedScript_TransformLogic

    ''' <summary>
    ''' Keys of the links already applied in the current chain of nested
    ''' AfterWindowQuestionChangeLogic calls. Only the call that started the chain clears it, so a
    ''' link that leads back to an earlier one stops instead of recursing forever.
    ''' </summary>
    Private m_LinkedSelections As New System.Collections.Generic.HashSet(Of String)


    Public Overrides Sub BeforeWindowQuestionChangeLogic(ByVal NewQuestion As WeltaRia.Question, ByVal OldQuestion As WeltaRia.Question, ByVal window As WeltaRia.AWindow)
        MyBase.BeforeWindowQuestionChangeLogic(NewQuestion, OldQuestion, window)
    End Sub

    Public Overrides Sub AfterWindowQuestionChangeLogic(ByVal NewQuestion As WeltaRia.Question, ByVal OldQuestion As WeltaRia.Question, ByVal window As WeltaRia.AWindow)
        MyBase.AfterWindowQuestionChangeLogic(NewQuestion, OldQuestion, window)

        'If a configuration is selected with an attribute then Glass Customer update it.
        Dim strNewQuestionBackendName As String = NewQuestion.BackendName
        Dim strNewQuestionCurrentAnswerBackendName As String = NewQuestion.CurrentAnswerBackendName
        ' An empty result means the new answer carries no link, and the method leaves with only
        ' the base logic run.
        Dim Attrib_GlassCustomer As String = window.LookupAttribute(11, strNewQuestionBackendName, strNewQuestionCurrentAnswerBackendName, "-")
        If Attrib_GlassCustomer = "" Then Exit Sub
        ' Parts after the third are ignored, so "A::B::C::D" links to answer C of question B in
        ' group A. Fewer than three parts ends the method.
        Dim paArray As String() = Split(Attrib_GlassCustomer, "::")
        If paArray.Length < 3 Then Exit Sub

        Dim CompName As String
        CompName = paArray(0)
        Dim QuestionName As String
        QuestionName = paArray(1)
        Dim AnswerFullPath As String
        AnswerFullPath = paArray(2)
        ' Each level is checked for Nothing before descending further. Only an answer that is
        ' currently visible is applied.
        If Not window.QuestionGroups.Item(CompName) Is Nothing Then
            If Not window.QuestionGroups.Item(CompName).Questions.Item(QuestionName) Is Nothing Then
                If Not window.QuestionGroups.Item(CompName).Questions.Item(QuestionName).Answers.Item(AnswerFullPath) Is Nothing Then
                    If True = window.QuestionGroups.Item(CompName).Questions.Item(QuestionName).Answers.Item(AnswerFullPath).Visible Then
                        Dim strLinkKey As String = CompName & "::" & QuestionName & "::" & AnswerFullPath
                        ' This link was already applied higher up in the same chain, so applying
                        ' it again would only recurse.
                        If m_LinkedSelections.Contains(strLinkKey) Then Exit Sub
                        ' Marks whether this call started the chain. Only that call may clear the
                        ' set afterwards.
                        Dim blnOuterLink As Boolean = (m_LinkedSelections.Count = 0)
                        m_LinkedSelections.Add(strLinkKey)
                        Try
                            ' Selects the linked answer, then runs both change hooks with the
                            ' target question as new and old. The nested After call may follow a
                            ' further link from that answer.
                            window.QuestionGroups.Item(CompName).Questions.Item(QuestionName).CurrentAnswer = window.QuestionGroups.Item(CompName).Questions.Item(QuestionName).Answers.Item(AnswerFullPath)
                            Call Me.BeforeWindowQuestionChangeLogic(window.QuestionGroups.Item(CompName).Questions.Item(QuestionName), window.QuestionGroups.Item(CompName).Questions.Item(QuestionName), window)
                            Call Me.AfterWindowQuestionChangeLogic(window.QuestionGroups.Item(CompName).Questions.Item(QuestionName), window.QuestionGroups.Item(CompName).Questions.Item(QuestionName), window)
                        Finally
                            ' Runs even when a nested call throws, so a failed chain cannot leave
                            ' stale keys that would block later, unrelated changes.
                            If blnOuterLink Then m_LinkedSelections.Clear()
                        End Try
                    End If
                End If
            End If
        End If


    End Sub
    ''' <summary>
    ''' Runs after the base filtering. It first fills the helper questions for each window, then
    ''' derives the overall sizes from the shape of all windows.
    ''' </summary>
    Public Overrides Sub WrappingQuestionFiltering(ByVal SourceWrap As WeltaRia.AVSAWrapping)
        MyBase.WrappingQuestionFiltering(SourceWrap)

        Dim objGlobalQ As WeltaRia.QuestionGroup

        For Each objWindow As WeltaRia.AWindow In SourceWrap.Windows
            ' Only windows that have a ParentCommon get their helper questions filled.
            If Not objWindow.ParentCommon Is Nothing Then

                objGlobalQ = objWindow.QuestionGroups("Estimate Form")
                If Not objGlobalQ Is Nothing Then

                    Dim Helper As WeltaRia.Question = objGlobalQ.Questions("Dynamic Defaulting Helper")
                    Dim Helper2 As WeltaRia.Question = objGlobalQ.Questions("Dynamic Defaulting Helper 2")
                    Dim TranslateHelper As WeltaRia.Question = objGlobalQ.Questions("Translate Helper")
                    If Not Helper2 Is Nothing Then
                        ' Each helper is written only while it is empty, so a value already set is
                        ' kept on later filtering passes.
                        If Helper2.CurrentStringValue = "" Then
                            Helper2.CurrentStringValue = CSSharedFunctions.PK_LookupAttribute(CType(objWindow, WeltaRia.Window), "60", "Current", "-", "-")
                        End If
                    End If

                    If Not Helper Is Nothing Then
                        If Helper.CurrentStringValue = "" Then

                            Dim strHelperVersion As String = ""
                            Dim sVersion As String = CommonConstants.GetMilenixPKSetting(CommonConstants.MilenixPKSetting.VARIANT_PROGRAM)
                            ' A missing setting still gives a value, for example "Unknown::"
                            ' followed by the PKVersion.
                            If sVersion Is Nothing Then sVersion = "Unknown"
                            strHelperVersion = sVersion + "::"
                            strHelperVersion = strHelperVersion & Me.DataAccess.PKVersion
                            Helper.CurrentStringValue = strHelperVersion

                        End If
                    End If

                    If Not TranslateHelper Is Nothing Then
                        If TranslateHelper.CurrentStringValue = "" Then
                            TranslateHelper.CurrentStringValue = CSSharedFunctions.PK_LookupAttribute(CType(objWindow, WeltaRia.Window), "59", "Current", "-", "-")
                        End If
                    End If

                End If
            End If
        Next

        Dim offset As New OffsetSettings
        'The actual sight line is calculated from the outside of frame
        'to outside of frame on all sides, so set offset to zero instead of 0.125 inside the frame
        'as PK does.  But desired offsets is 0.25
        offset = New OffsetSettings(0.25, 0.25, 0.25, 0.25).GenerateInverseOffsetSettings

        ' The combined outline of all windows in the wrapping. It is sorted before its size is
        ' read.
        Dim ADP As AAdvacnedDrawingParametric = GetWrappingADP(SourceWrap)

        ADP.SortComponentsClockwise()

        ' The frame sizes come from the shape before it is offset. Locking the question keeps it
        ' from being edited.
        Dim qOverallFrameWidth As WeltaRia.Question = SourceWrap.QuestionGroups.FindQuestion("Overall Frame Width")
        If Not qOverallFrameWidth Is Nothing Then

            qOverallFrameWidth.Locked = True
            qOverallFrameWidth.CurrentFloatValue = CSng(ADP.Width)
        End If

        Dim qOverallFrameHeight As WeltaRia.Question = SourceWrap.QuestionGroups.FindQuestion("Overall Frame Height")
        If Not qOverallFrameHeight Is Nothing Then

            qOverallFrameHeight.Locked = True
            qOverallFrameHeight.CurrentFloatValue = CSng(ADP.Height)

        End If

        ' The offset shape replaces ADP, so the rough-opening questions below are measured on the
        ' offset outline rather than the frame.
        ADP = ADP.GenerateOffsetShape(offset)


        Dim qOverallRoughOpWidth As WeltaRia.Question = SourceWrap.QuestionGroups.FindQuestion("Overall Rough Opening Width")
        If Not qOverallRoughOpWidth Is Nothing Then

            qOverallRoughOpWidth.Locked = True
            qOverallRoughOpWidth.CurrentFloatValue = CSng(ADP.Width)

        End If

        Dim qOverallRoughOpHeight As WeltaRia.Question = SourceWrap.QuestionGroups.FindQuestion("Overall Rough Opening Height")
        If Not qOverallRoughOpHeight Is Nothing Then

            qOverallRoughOpHeight.Locked = True
            qOverallRoughOpHeight.CurrentFloatValue = CSng(ADP.Height)

            ' When the frame is taller than the computed rough opening, the height is recomputed
            ' from the frame instead. For a frame height of 48, it becomes 48 minus the sum of the
            ' inverse top and bottom offsets.
            If Not qOverallFrameHeight Is Nothing AndAlso qOverallFrameHeight.CurrentFloatValue > qOverallRoughOpHeight.CurrentFloatValue Then
                qOverallRoughOpHeight.CurrentFloatValue = CSng(qOverallFrameHeight.CurrentFloatValue - (offset.TopOffset + offset.BottomOffset))
            End If
        End If
    End Sub

    ''' <summary>
    ''' Returns an empty GeneralShapeParametric when no component segments are found. The filtering
    ''' step then reads that shape's Width and Height.
    ''' </summary>
    Public Function GetWrappingADP(ByVal SourceWrap As WeltaRia.AVSAWrapping) As AAdvacnedDrawingParametric

        Dim polyout As New GeneralShapeParametric
        ' Segments are gathered from every window of the wrapping, so the resulting shape spans
        ' the whole configuration.
        Dim CompSegs() As CompSegment = SharedLibrary.CalcComLengthHelpers.GetConfigurationsCompSegs(SourceWrap.Windows)



        'populate the poly out only if we come back with something
        If Not CompSegs Is Nothing Then
            polyout = AAdvacnedDrawingParametric.GenerateFromSegmentList(CompSegs)
            ' Recomputes the properties from the new components, so that Width and Height reflect
            ' the segments just added.
            DirectCast(polyout, AAdvacnedDrawingParametric).RecalcuatePropertiesFromComponents()

        End If

        Return polyout

    End Function

End Class
