' Overrides the question-change and filtering hooks of the generated transform script for windows,
' wrappings and mulls. After a window question changes, the base logic runs, and then, if the old
' question was Unit Type, that window's RunningUnitTypeChangeFromCompleteUnit flag is cleared from
' its property bag. Wrapping filtering reads the Do Not Remove flag and runs the base filtering.
' It then goes through each window: it fills empty helper questions, resolves the Catalog answer,
' and rescales add-on prices through UpdateAddonListPricesForPriceBookChange when the stored
' catalog helper holds a different number. After that, casing mirroring runs. Mull filtering sets
' Force Mull Break visibility and locking, and derives corner mull widths from the Corner Unit
' Location of the windows on each side of the mull.
Imports Microsoft.Win32
Imports System.Collections.Generic
Imports System.Windows.Forms
Imports WeltaRia
Imports WeltaRia.ACESAPILibrary
Imports TormeVex
Imports ZALDETIA.DataAccessInterface
Imports ZALDETIA.WindowClassLibrary
Imports ZALDETIA.Interface
Imports WeltaRiaIO

Partial Public Class GrilleRatingScript
    Inherits GeneratedScript_TransformLogic

#Region " Transform Logic Functions "

    Public Overrides Sub AfterWindowQuestionChangeLogic(ByVal NewQuestion As WeltaRia.Question, ByVal OldQuestion As WeltaRia.Question, ByVal window As WeltaRia.AWindow)

        Dim CustomPerformanceCounter As CommonLibrary.ParadigmPerformance = Nothing
        If Not window.ParentCommon Is Nothing AndAlso Not window.ParentCommon.paradigmPerformanceList Is Nothing Then
            ' The counter is only created and started when the window has a ParentCommon with a
            ' performance list; otherwise it stays Nothing and the Stop at the end is skipped.
            CustomPerformanceCounter = window.ParentCommon.paradigmPerformanceList.AddCounter("PK Library 210", "AfterWindowQuestionChangeLogic")
            CustomPerformanceCounter.Start()
        End If

        ' The base hook runs before the flag below is removed, so anything it triggers still sees
        ' RunningUnitTypeChangeFromCompleteUnit set for this window.
        MyBase.AfterWindowQuestionChangeLogic(NewQuestion, OldQuestion, window)

        ' OldQuestion is read without a Nothing check, so callers must always pass the previous
        ' question.
        If OldQuestion.BackendName = "Unit Type" Then
            If Not window.PropertyBag Is Nothing Then
                ' The key is scoped by window ID; for window ID 7 it is
                ' "RunningUnitTypeChangeFromCompleteUnit::7", so flags for other windows sharing
                ' the bag stay in place.
                If window.PropertyBag.ContainsKey("RunningUnitTypeChangeFromCompleteUnit::" & window.ID.ToString) Then
                    window.PropertyBag.Remove("RunningUnitTypeChangeFromCompleteUnit::" & window.ID.ToString)
                End If
            End If
        End If

        ' Stopped only if it was created above, mirroring the guard at the start.
        If Not CustomPerformanceCounter Is Nothing Then CustomPerformanceCounter.Stop()
    End Sub
    Public Overrides Sub AfterWrappingQuestionChangeLogic(ByVal NewQuestion As WeltaRia.Question, ByVal OldQuestion As WeltaRia.Question, ByVal wrapping As WeltaRia.AVSAWrapping)
        ' No wrapping-specific work is added here; the base behaviour is used unchanged.
        MyBase.AfterWrappingQuestionChangeLogic(NewQuestion, OldQuestion, wrapping)
    End Sub
    Public Overrides Sub WrappingQuestionFiltering(ByVal SourceWrap As AVSAWrapping)
        ' The flag is read before base filtering runs, and it only becomes True when the question
        ' exists and its string value is exactly "Yes".
        Dim DoNotRemoveMirroringLogic As Boolean = False
        If Not SourceWrap Is Nothing Then
            Dim DoNotRemoveMirroringLogicQuestion As Question = SourceWrap.QuestionGroups.FindQuestion("Do Not Remove - See TKR")
            If Not DoNotRemoveMirroringLogicQuestion Is Nothing AndAlso DoNotRemoveMirroringLogicQuestion.CurrentStringValue = "Yes" Then DoNotRemoveMirroringLogic = True
        End If

        MyBase.WrappingQuestionFiltering(SourceWrap)

        'Update prices in AddOn List questions on any extensible window group questions if the price book has been changed
        For Each SourceWindow As AWindow In SourceWrap.Windows
            ' Windows without a ParentCommon skip all helper filling and catalog handling below.
            If SourceWindow.ParentCommon Is Nothing Then Continue For


            ' Each question is looked up by name in the Unit group, and each block below acts only
            ' when its question was found.
            Dim SourceQuestionGroup As QuestionGroup = SourceWindow.QuestionGroups.Item("Unit")
            If SourceQuestionGroup Is Nothing Then Continue For
            Dim DynamicDefaultHelper As Question = SourceQuestionGroup.Questions.Item("Dynamic Defaulting Helper")
            Dim DynamicDefaultHelper2 As Question = SourceQuestionGroup.Questions.Item("Dynamic Defaulting Helper 2") 'Added for Nice Slider Issue (1.100)
            Dim TranslateHelper As Question = SourceQuestionGroup.Questions.Item("Translate Helper") 'Added for PartialPosition question migration
            Dim CatalogQuestion As Question = SourceQuestionGroup.Questions.Item("Catalog")
            Dim CatalogHelperQuestion As Question = SourceQuestionGroup.Questions.Item("Catalog Helper")

            'Added for Nice Slider Issue (1.100)
            If Not DynamicDefaultHelper2 Is Nothing Then
                If DynamicDefaultHelper2.CurrentStringValue = "" Then
                    ' Filled only while empty, so a value set on an earlier pass is kept across
                    ' later filtering runs.
                    DynamicDefaultHelper2.CurrentStringValue = PK_LookupAttribute(SourceWindow, "447", "Current", "-", "-")
                End If
            End If

            If Not DynamicDefaultHelper Is Nothing Then
                If DynamicDefaultHelper.CurrentStringValue = "" Then
                    ' The helper becomes company name, "::", then PK version; with no company
                    ' setting it reads "Unknown::" followed by DataAccess.PKVersion.
                    Dim strTemp1 As String = CommonConstants.GetMilenixPKSetting(CommonConstants.MilenixPKSetting.CompanyName)
                    If strTemp1 Is Nothing Then
                        strTemp1 = "Unknown"
                    End If
                    Dim tempString1 As String = strTemp1 & "::"
                    tempString1 = tempString1 & DataAccess.PKVersion
                    DynamicDefaultHelper.CurrentStringValue = tempString1
                End If
            End If

            'Added for PartialPosition question migration
            If Not TranslateHelper Is Nothing Then
                Dim allowTranslate As Boolean = True
                ' allowTranslate turns False only when the full parent chain exists and the window
                ' group is not loading a configuration; a missing windowset or group leaves it
                ' True.
                If Not SourceWindow.ParentWindowset Is Nothing AndAlso Not SourceWindow.ParentWindowset.ParentWindowGroup Is Nothing AndAlso _
                    Not SourceWindow.ParentWindowset.ParentWindowGroup.LoadingConfiguration Then
                    'In this case this is a user-driven catalog change and we should NOT copy the PK value over
                    allowTranslate = False
                End If

                ' The lookup runs when the helper is empty or when allowTranslate is False; during
                ' a configuration load, a helper that already has a value is left as it is.
                If (TranslateHelper.CurrentStringValue = "") Or Not allowTranslate Then
                    'Only copy the PK down if it was null before (Master Configuration Logic only should run the first time)
                    TranslateHelper.CurrentStringValue = PK_LookupAttribute(SourceWindow, "445", "Current", "-", "-")
                End If
            End If

            ' The catalog block is skipped when RemoteMode is on and PKVersion is anything other
            ' than "-1".
            If Not CatalogHelperQuestion Is Nothing Then
                'if remote then DO NOT run the rest of this code. 
                If Not (RemoteMode And DataAccess.PKVersion <> "-1") Then

                    Dim allowCat As Boolean = True
                    If Not SourceWindow.ParentWindowset Is Nothing AndAlso Not SourceWindow.ParentWindowset.ParentWindowGroup Is Nothing AndAlso _
                        Not SourceWindow.ParentWindowset.ParentWindowGroup.LoadingConfiguration Then
                        'In this case this is a user-driven catalog change and we should NOT copy the PK value over
                        allowCat = False
                    End If

                    ' Same rule as the translate helper: run when the catalog helper is empty or
                    ' outside a configuration load.
                    If (CatalogHelperQuestion.CurrentStringValue = "" Or Not allowCat) Then

                        'Only copy the PK down if it was null before (Master Configuration Logic only should run the first time)
                        LibraryObject.RunPKLibraryClassFunction(1003, "WindowQuestionFiltering_Unit", "SetCatalog", New Object() {SourceWindow, CatalogQuestion})

                        'LOOKUP PK CATALOG VALUE
                        Dim catalog As Integer = 0
                        ' catalog stays 0 when there is no current answer or its backend name is
                        ' not an integer, and then the helper is left untouched.
                        If Not CatalogQuestion Is Nothing AndAlso Not CatalogQuestion.CurrentAnswer Is Nothing Then
                            Integer.TryParse(CatalogQuestion.CurrentAnswer.BackendName, catalog)
                        End If

                        'UPDATE CATALOG HELPER
                        If catalog > 0 Then

                            Dim iPreviousPB As Integer = 0
                            ' The previous price book comes from the helper text; e.g. helper "3"
                            ' and catalog 5 rescales prices from 3 to 5, then the helper becomes
                            ' "5". An empty or non-numeric helper skips the rescale but still
                            ' receives the new catalog.
                            If Integer.TryParse(CatalogHelperQuestion.CurrentStringValue, iPreviousPB) Then
                                UpdateAddonListPricesForPriceBookChange(SourceWindow, iPreviousPB, catalog)
                            End If

                            ' The integer is stored through implicit conversion to the question's
                            ' string value, so the next pass can parse it back as the previous
                            ' price book.
                            CatalogHelperQuestion.CurrentStringValue = catalog
                        End If

                    End If
                End If
            End If

        Next SourceWindow

        'perform casing-Jambs-Trim mirroring.
        Dim args() As Object = {SourceWrap}
        ' Casing mirroring runs for every wrapping, whatever the Do Not Remove flag says; only the
        ' extra mirroring below depends on it.
        LibraryObject.RunPKLibraryClassFunction(1007, "WrappingQuestionFiltering_Casing", "WrappingQuestionFiltering_Casing", args)

        'Added for Nice Slider Issue (1.100)
        If DoNotRemoveMirroringLogic Then
            'Additional casing jambs trim mirroring
            MirrorWrappingToWindowQA(SourceWrap, "Casing-Jambs-Trim", "Door Sill", "Unit", "Mirrored Door Sill")
            ' Each call pairs a question in the wrapping's Casing-Jambs-Trim group with a Mirrored
            ' question in the windows' Unit group.
            MirrorWrappingToWindowQA(SourceWrap, "Casing-Jambs-Trim", "Floor Sill on Bottommost Window(s)", "Unit", "Mirrored Floor Sill on Bottommost Window(s)")
            MirrorWrappingToWindowQA(SourceWrap, "Casing-Jambs-Trim", "Jamb Depth", "Unit", "Mirrored Jamb Depth")

            'BUGFIX 2.257 for Door Sill / Flush Interior Look mirroring
            MirrorWrappingToWindowQA(SourceWrap, "Casing-Jambs-Trim", "Flush Interior Look", "Unit", "Mirrored Flush Interior Look")

            ' Extensible mull filtering for the wrapping is only run under the same flag, after
            ' all mirrored values are in place.
            MullExtensibleQAFiltering_WrappingQuestionFiltering(SourceWrap)
        End If
    End Sub

    ''' <summary>
    ''' Scales add-on prices from one price book to another by chaining per-step multipliers between
    ''' every catalog number lying between the two books.
    ''' </summary>
    Private Sub UpdateAddonListPricesForPriceBookChange(ByVal SourceWindow As WeltaRia.AWindow, _
        ByVal iPreviousPB As Integer, ByVal iCurrentPB As Integer)

        Dim bAllowOnCatalogChange As Boolean = True

        ' Nothing happens unless both books are positive and differ; an unchanged catalog leaves
        ' prices as they are.
        If iPreviousPB > 0 AndAlso iCurrentPB > 0 AndAlso iPreviousPB <> iCurrentPB Then

            If bAllowOnCatalogChange Then

                ' The range is always ordered low to high; e.g. previous 5, current 3 gives low 3,
                ' high 5 and bAscending False.
                Dim iLowCat As Integer = iPreviousPB
                Dim iHighCat As Integer = iCurrentPB
                Dim bAscending As Boolean = True
                If iPreviousPB > iCurrentPB Then
                    iLowCat = iCurrentPB
                    iHighCat = iPreviousPB
                    bAscending = False
                End If

                ' Only Catalog answers whose backend name parses as an integer inside the
                ' inclusive range are kept; e.g. answers 1,3,4,5,7 with range 3..5 give 3,4,5.
                Dim lstCat As New List(Of Integer)
                Dim SourceQuestionGroup As QuestionGroup = SourceWindow.QuestionGroups.Item("Unit")
                If Not SourceQuestionGroup Is Nothing Then
                    Dim CatalogQuestion As Question = SourceQuestionGroup.Questions.Item("Catalog")
                    If Not CatalogQuestion Is Nothing Then
                        Dim iTemp As Integer = 0
                        For Each ans As Answer In CatalogQuestion.Answers
                            iTemp = 0
                            If Integer.TryParse(ans.BackendName, iTemp) Then
                                If iTemp >= iLowCat And iTemp <= iHighCat Then
                                    lstCat.Add(iTemp)
                                End If
                            End If
                        Next
                    End If
                End If

                ' Sorting makes neighbouring entries adjacent catalog steps, which the pairing
                ' loop below relies on.
                lstCat.Sort()

                'now get change value for each catalog change. This may be up or down depending on whether this is an increase or dec to overall PB value
                Dim lstMult As New List(Of Single)
                Dim fMult As Single

                ' Each adjacent pair gives one lookup, so 3,4,5 yields pairs (3,4) and (4,5); with
                ' fewer than two catalogs the loop does not run and no price changes.
                For l As Integer = 0 To lstCat.Count - 2
                    fMult = SourceWindow.LookupPricingAttr(lstCat(l), "1757", lstCat(l + 1), "-", 0)
                    ' Only multipliers above 0, below 999998 and not exactly 1 are kept, since
                    ' anything else would give no usable scaling step.
                    If fMult > 0.0F And fMult < 999998.0F And fMult <> 1.0F Then
                        lstMult.Add(fMult)
                    End If
                Next

                'reverse to get rid of nasty rounding errors affecting our results.
                If Not bAscending Then
                    ' Reversal makes a downward change divide out the steps from the high catalog
                    ' down. E.g. 10.00 going up with 1.05 then 1.10 becomes 10.50 then 11.55;
                    ' going back down divides by 1.10 then 1.05 and returns 10.00.
                    lstMult.Reverse()
                End If

                ' With no usable multiplier every price stays as it is.
                If lstMult.Count > 0 Then

                    'need to loop through child windows here too.
                    For Each SubUnit As AWindow In FindSubUnits(SourceWindow, "")
                        For Each qgrp As QuestionGroup In SubUnit.QuestionGroups
                            For Each sourceQ As Question In qgrp.Questions

                                ' Only Float questions named Unit Notes Add-on or Custom Glass
                                ' Type Quoted Cost, or whose name contains List Add-on, are
                                ' rescaled.
                                If sourceQ.QuestionType = QuestionTypes.Float Then

                                    If sourceQ.BackendName = "Unit Notes Add-on" OrElse _
                                        sourceQ.BackendName = "Custom Glass Type Quoted Cost" OrElse _
                                        sourceQ.BackendName.Contains("List Add-on") Then

                                        Dim fValue As Single = 0.0F

                                        ' A leading "$" is stripped before parsing; unparsable,
                                        ' zero or negative amounts are left untouched.
                                        If Single.TryParse(Replace(sourceQ.CurrentStringValue, "$", ""), fValue) Then
                                            If fValue > 0.0F Then
                                                For Each fMult In lstMult
                                                    If bAscending Then
                                                        ' Rounding to 0.01 after each step, rather than once
                                                        ' at the end, keeps each intermediate amount a whole
                                                        ' cent.
                                                        fValue = CSng(SharedLibrary.MathHelpers.Round(fValue * fMult, 0.01, GeneralMath.RoundDirection.Nearest))
                                                    Else
                                                        fValue = CSng(SharedLibrary.MathHelpers.Round(fValue / fMult, 0.01, GeneralMath.RoundDirection.Nearest))
                                                    End If
                                                Next fMult

                                                ' The value is written back as a plain number, so
                                                ' any "$" in the old text is not restored.
                                                sourceQ.CurrentStringValue = fValue
                                            End If
                                        End If
                                    End If
                                End If

                            Next sourceQ
                        Next qgrp
                    Next SubUnit

                    ' Grilleapp questions are rescaled only when their name contains List Add-on;
                    ' the other add-on names are not matched here.
                    If Not SourceWindow.Grilleapp Is Nothing Then
                        For Each sourceQ As Question In SourceWindow.Grilleapp.Questions
                            If sourceQ.QuestionType = QuestionTypes.Float Then
                                If sourceQ.BackendName.Contains("List Add-on") Then
                                    Dim fValue As Single = 0.0F
                                    If Single.TryParse(Replace(sourceQ.CurrentStringValue, "$", ""), fValue) Then
                                        If fValue > 0.0F Then
                                            For Each fMult In lstMult
                                                If bAscending Then
                                                    fValue = CSng(SharedLibrary.MathHelpers.Round(fValue * fMult, 0.01, GeneralMath.RoundDirection.Nearest))
                                                Else
                                                    fValue = CSng(SharedLibrary.MathHelpers.Round(fValue / fMult, 0.01, GeneralMath.RoundDirection.Nearest))
                                                End If
                                            Next fMult
                                            sourceQ.CurrentStringValue = fValue
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    End If

                    Dim sourceWrapping As AVSAWrapping = SourceWindow.ParentWrapping
                    ' Wrapping-level add-ons are rescaled only when this window is the first
                    ' window of its wrapping, so a catalog change on any other window leaves them
                    ' unchanged.
                    If Not sourceWrapping Is Nothing AndAlso sourceWrapping.Windows.Count > 0 AndAlso sourceWrapping.Windows(0) Is SourceWindow Then
                        For Each qgrp As QuestionGroup In sourceWrapping.QuestionGroups
                            For Each sourceQ As Question In qgrp.Questions
                                If sourceQ.QuestionType = QuestionTypes.Float Then
                                    ' Here Mull Group Notes Add-on stands in for the unit-level
                                    ' notes question, together with any List Add-on question.
                                    If sourceQ.BackendName = "Mull Group Notes Add-on" OrElse _
                                        sourceQ.BackendName.Contains("List Add-on") Then
                                        Dim fValue As Single = 0.0F
                                        If Single.TryParse(Replace(sourceQ.CurrentStringValue, "$", ""), fValue) Then
                                            If fValue > 0.0F Then
                                                For Each fMult In lstMult
                                                    If bAscending Then
                                                        fValue = CSng(SharedLibrary.MathHelpers.Round(fValue * fMult, 0.01, GeneralMath.RoundDirection.Nearest))
                                                    Else
                                                        fValue = CSng(SharedLibrary.MathHelpers.Round(fValue / fMult, 0.01, GeneralMath.RoundDirection.Nearest))
                                                    End If
                                                Next fMult
                                                sourceQ.CurrentStringValue = fValue
                                            End If
                                        End If
                                    End If
                                End If
                            Next
                        Next
                    End If

                End If
            End If

        End If

    End Sub

    ''' <summary>
    ''' SourceMull is used without a Nothing check, and nothing is changed when the windowset is
    ''' Nothing or has no windows.
    ''' </summary>
    Private Sub MullExtensibleQAFiltering_MullFiltering(ByVal SourceWindowGroup As WeltaRia.AWindowGroup, ByVal SourceWindowset As WeltaRia.AWindowset, ByVal SourceMull As WeltaRia.Mull)
        'Do any mull extensible question filtering here
        If Not SourceWindowset Is Nothing Then
            'No changes if there are no windows
            If SourceWindowset.Windows.Count = 0 Then Exit Sub

            'Force Mull Break
            Dim Q As WeltaRia.ExtensibleMullQuestion = SourceMull.QuestionsForSelectedOption.Item("Force Mull Break")
            If Not Q Is Nothing Then
                Dim lstVisAnswers As New List(Of String)
                Dim lstInvisAnswers As New List(Of String)

                ' The question is hidden first, its labels are rebuilt, and only then is its
                ' visibility set from CheckForceMullBreak.
                Q.Visible = False 'hard set to be invisible. It is always calculated internally
                Q.Answers.ShowAllAnswers()
                ' The display name uses ", " and the descriptor "," with no space; a mull
                ' indicator M1 gives "M1, Force Mull Break" and "M1,Force Mull Break".
                Q.DisplayName = SourceMull.VisualIndicator & ", " & Q.BackendName
                Q.CommonDescriptor = SourceMull.VisualIndicator & "," & Q.BackendName
                Q.Visible = CheckForceMullBreak(SourceMull)

                ' Yes and No are passed as answers for the visible case, and only No for the
                ' hidden case, to the shared validation.
                lstVisAnswers.Add("Yes")
                lstVisAnswers.Add("No")
                lstInvisAnswers.Add("No")

                CSSharedFunctions.ValidateInternalAnswers(SourceMull, SourceWindowGroup, Q, lstVisAnswers, lstInvisAnswers)

                'Ensure AnswerIndex is valid
                MullExtensibleQAFiltering_ValidateQuestion(Q)

                ' The question can be edited only while more than one answer stays visible; with
                ' one or none it is locked.
                If Q.VisibleAnswerCount > 1 Then
                    Q.Locked = False
                Else
                    Q.Locked = True
                End If
            End If

            ' -1 marks that no corner width was derived; it is still written into both side width
            ' questions below.
            Dim fCornerMullWidth As Single = -1.0F

            'Sets the default mulln width to the dimension of the two selected windows (for corners)
            If SourceMull.LeftWindows.Count > 0 AndAlso SourceMull.RightWindows.Count > 0 Then
                Dim leftWindow As WeltaRia.AWindow = CType(SourceMull.LeftWindows(0), AWindow)
                ' With several left windows, the one that comes first in the windowset's window
                ' order wins; the GoTo leaves the loop at that first match.
                If SourceMull.LeftWindows.Count > 1 Then
                    For Each win As AWindow In SourceWindowset.Windows
                        If SourceMull.LeftWindows.Contains(win) Then
                            leftWindow = win
                            GoTo BreakForLeft
                        End If
                    Next
                End If
BreakForLeft:

                Dim rightWindow As WeltaRia.AWindow = CType(SourceMull.RightWindows(0), AWindow)
                ' Right windows are picked the same way, falling back to RightWindows(0) when
                ' there is only one.
                If SourceMull.RightWindows.Count > 1 Then
                    For Each win As AWindow In SourceWindowset.Windows
                        If SourceMull.RightWindows.Contains(win) Then
                            rightWindow = win
                            GoTo BreakForRight
                        End If
                    Next
                End If
BreakForRight:

                ' Both windows are expected to carry this dimension, since it is dereferenced
                ' directly afterwards.
                Dim LeftMullDimension As WeltaRia.Dimension = leftWindow.Dimensions.Item("Corner Unit Location")
                Dim RightMullDimension As WeltaRia.Dimension = rightWindow.Dimensions.Item("Corner Unit Location")

                'If CornerUnitLocation=Left on Left window and CornerUnitLocation=Right on Right window
                If Not LeftMullDimension.CurrentAnswer Is Nothing AndAlso LeftMullDimension.CurrentAnswer.FloatValue = 1 AndAlso Not RightMullDimension.CurrentAnswer Is Nothing AndAlso RightMullDimension.CurrentAnswer.FloatValue = 2 Then
                    ' The connection type is read from the left window's windowset, which is the
                    ' windowset that is also passed to the boxed-width calculation.
                    Dim CornerConnectionTypeDimension As WeltaRia.Dimension = leftWindow.ParentWindowset.Dimensions.Item("Corner Connection Type")
                    'If CornerConnectionType is Boxed
                    If CornerConnectionTypeDimension.CurrentAnswer.BackendName.Contains("Boxed") Then
                        ' Boxed corners take the shared width, Mitered ones use 0, and any other
                        ' type leaves the width at -1.
                        fCornerMullWidth = CSSharedFunctions.Corner_ReturnBoxedCornerMullWidth(leftWindow.ParentWindowset)

                    ElseIf CornerConnectionTypeDimension.CurrentAnswer.BackendName.Contains("Mitered") Then
                        fCornerMullWidth = 0
                    End If
                End If
            End If

            ' Both side width questions are always locked and overwritten, so users cannot edit
            ' them, and they show -1 when no corner was found.
            For Each sourceQuestion As ExtensibleMullQuestion In SourceMull.Questions
                If sourceQuestion.BackendName = "Side 1 Corner Mull Width" Or sourceQuestion.BackendName = "Side 2 Corner Mull Width" Then
                    sourceQuestion.Locked = True
                    sourceQuestion.CurrentFloatValue = fCornerMullWidth
                End If
            Next

            ' Only a positive width updates answers; a Standard Boxed Corner answer gets twice the
            ' side width, e.g. 0.75 becomes 1.5, while Mitered (0) leaves answers alone.
            If fCornerMullWidth > 0 Then
                For Each sourceanswer As Answer In SourceMull.Answers
                    If sourceanswer.BackendName.Contains("Standard Boxed Corner") Then
                        sourceanswer.FloatValue = fCornerMullWidth * 2.0F
                    End If
                Next
            End If


            ''Leave Mull Angle Type (QA) hidden
            Dim sourceMullQuestion As WeltaRia.ExtensibleMullQuestion = SourceMull.QuestionsForSelectedOption.Item("Mull Angle Type")
            ' Mull Angle Type is hidden whenever it exists for the selected option, whatever the
            ' corner state.
            If Not sourceMullQuestion Is Nothing Then
                sourceMullQuestion.Visible = False
            End If

        End If

    End Sub
    ''' <summary>
    ''' Returns True for every mull, so Force Mull Break ends up visible whenever the question
    ''' exists.
    ''' </summary>
    Public Function CheckForceMullBreak(ByVal SourceMull As WeltaRia.Mull) As Boolean
        Dim bReturn As Boolean = True

        Return bReturn
    End Function

#End Region '------------------------------------------------------------------------------ end of region: 'Transform Logic Functions'------

End Class
