' Customizes grille, question and mull behavior for one product library by overriding hooks of the
' inherited transform script. Question-change hooks copy frame finish and color answers into
' hidden sash questions when the unit type moves from complete unit to sash only. They also clear
' a helper value when the component parts answer changes. After grilles are applied, each glass's
' questions get help images, optional glass-numbered display names and common descriptors, and
' hidden per-bar size questions are added or removed to mirror the applied bar answers. Some
' overrides record that a change happened by adding a key, built from the window ID, to the window
' property bag, and several wrap the base call in an optional performance counter.
Imports ZALDETIA.DataServices
Imports WeltaRia
Imports ZALDETIA.DrawingObjects

Partial Public Class GrilleRatingScript
    Inherits GeneratedScript_TransformLogic

    ''' <summary>
    ''' Only forwards to the base implementation, so window transforms behave exactly as in the
    ''' inherited script.
    ''' </summary>
    Public Overrides Sub AfterWindowTransform(ByVal window As WeltaRia.AWindow, ByVal NewTemplates As WeltaRia.WindowTemplateCombo, ByVal OldTemplates As WeltaRia.WindowTemplateCombo)
        MyBase.AfterWindowTransform(window, NewTemplates, OldTemplates)
    End Sub

    Public Overrides Sub BeforeWindowQuestionChangeLogic(ByVal NewQuestion As WeltaRia.Question, ByVal OldQuestion As WeltaRia.Question, _
                                                ByVal window As WeltaRia.AWindow)
        ' Both local handlers run before the base logic and outside the timed section, so their
        ' cost is not counted and the base sees any answers they changed. Each handler does
        ' nothing unless the old question has its own specific backend name.
        UnitTypeQAChange(NewQuestion, OldQuestion, window)
        ComponentPartProfileQAChange(NewQuestion, OldQuestion, window)

        ' The counter is created only when the window has a parent with a performance list;
        ' otherwise timing is skipped, and the Stop call below is guarded by the same Nothing
        ' check.
        Dim myCounter As CommonLibrary.ParadigmPerformance = Nothing
        If (window.ParentCommon IsNot Nothing) AndAlso (window.ParentCommon.paradigmPerformanceList IsNot Nothing) Then
            myCounter = window.ParentCommon.paradigmPerformanceList.AddCounter("PK Library 210", "BeforeWindowQuestionChangeLogic")
            myCounter.Start()
        End If
        ' Only this base call lies between Start and Stop, so the measured time covers the
        ' inherited question-change logic alone.
        MyBase.BeforeWindowQuestionChangeLogic(NewQuestion, OldQuestion, window)
        If myCounter IsNot Nothing Then
            myCounter.Stop()
        End If
    End Sub

    ''' <summary>
    ''' Clears the string value of the obsolete helper question when the component profile answer
    ''' changes. It acts only if the old question's backend name is Component Profile, both
    ''' questions have answers that are different objects, and the new question is the very object
    ''' found in the Component Parts group; any lookup that returns Nothing just ends the method.
    ''' </summary>
    Private Sub ComponentPartProfileQAChange(ByVal NewQuestion As WeltaRia.Question, ByVal OldQuestion As WeltaRia.Question, ByVal oW As WeltaRia.AWindow)
        Dim oQComponentParts As WeltaRia.Question = Nothing
        Dim oQOldHelper As WeltaRia.Question = Nothing

        If OldQuestion.BackendName = "Component Profile" Then
            If OldQuestion.CurrentAnswer IsNot Nothing AndAlso NewQuestion.CurrentAnswer IsNot Nothing AndAlso OldQuestion.CurrentAnswer IsNot NewQuestion.CurrentAnswer Then
                oQComponentParts = FindQuestion(oW, "Component Parts", "Component Profile")
                If oQComponentParts IsNot Nothing Then
                    ' Comparison is by reference, so a different question object with the same
                    ' names does not qualify.
                    If NewQuestion Is oQComponentParts Then
                        oQOldHelper = FindQuestion(oW, "Component Parts", "Component Profile - Obsolete Helper")
                        If oQOldHelper IsNot Nothing Then
                            oQOldHelper.CurrentStringValue = ""
                        End If
                    End If
                End If
            End If
        End If

    End Sub
    ''' <summary>
    ''' Reacts to a unit type change away from Complete Unit. For a change to Sash Only it copies
    ''' each exterior and interior frame setting into its sash counterpart, and for any new answer
    ''' it records that answer in the window property bag. The candidate list is shared by all copy
    ''' steps and emptied by every UnitTypeQAChange_SetNewAnswer call, so each group of Add calls
    ''' starts from an empty list.
    ''' </summary>
    Private Sub UnitTypeQAChange(ByVal NewQuestion As WeltaRia.Question, ByVal OldQuestion As WeltaRia.Question, ByVal oW As WeltaRia.AWindow)
        Dim myCopyQuestion As New List(Of WeltaRia.Question)


        If OldQuestion.BackendName = "Unit Type" Then
            ' Both answers must exist and be different objects; reselecting the same answer object
            ' or clearing the answer does nothing.
            If OldQuestion.CurrentAnswer IsNot Nothing AndAlso NewQuestion.CurrentAnswer IsNot Nothing AndAlso OldQuestion.CurrentAnswer IsNot NewQuestion.CurrentAnswer Then


                Select Case OldQuestion.CurrentAnswerBackendName
                    Case "Complete Unit"
                        Select Case NewQuestion.CurrentAnswerBackendName
                            Case "Sash Only"
                                ' Candidates are tried in the order added: the frame-specific
                                ' question first, then the general one. For example, if Exterior
                                ' Frame Finish is hidden and Exterior Finish is visible with
                                ' answer X, a hidden sash finish gets its own answer named X.
                                ' FindQuestion may add Nothing to the list, and the helper skips
                                ' such entries.
                                myCopyQuestion.Add(FindQuestion(oW, "Species-Finish-Color", "Exterior Frame Finish"))
                                myCopyQuestion.Add(FindQuestion(oW, "Species-Finish-Color", "Exterior Finish"))
                                UnitTypeQAChange_SetNewAnswer(FindQuestion(oW, "Species-Finish-Color", "Exterior Sash Finish"), myCopyQuestion)

                                myCopyQuestion.Add(FindQuestion(oW, "Species-Finish-Color", "Exterior Frame Color"))
                                myCopyQuestion.Add(FindQuestion(oW, "Species-Finish-Color", "Exterior Color"))
                                UnitTypeQAChange_SetNewAnswer(FindQuestion(oW, "Species-Finish-Color", "Exterior Sash Color"), myCopyQuestion)

                                ' Sterling extrusion, film and coating settings each have only a
                                ' frame question, so the list holds a single candidate for these
                                ' steps.
                                myCopyQuestion.Add(FindQuestion(oW, "Species-Finish-Color", "Exterior Sterling Frame Extrusion Finish"))
                                UnitTypeQAChange_SetNewAnswer(FindQuestion(oW, "Species-Finish-Color", "Exterior Sterling Sash Extrusion Finish"), myCopyQuestion)

                                myCopyQuestion.Add(FindQuestion(oW, "Species-Finish-Color", "Exterior Film Frame Color"))
                                UnitTypeQAChange_SetNewAnswer(FindQuestion(oW, "Species-Finish-Color", "Exterior Film Sash Color"), myCopyQuestion)

                                myCopyQuestion.Add(FindQuestion(oW, "Species-Finish-Color", "Exterior Coating Frame Color"))
                                UnitTypeQAChange_SetNewAnswer(FindQuestion(oW, "Species-Finish-Color", "Exterior Coating Sash Color"), myCopyQuestion)

                                myCopyQuestion.Add(FindQuestion(oW, "Species-Finish-Color", "Interior Frame Finish"))
                                myCopyQuestion.Add(FindQuestion(oW, "Species-Finish-Color", "Interior Finish"))
                                UnitTypeQAChange_SetNewAnswer(FindQuestion(oW, "Species-Finish-Color", "Interior Sash Finish"), myCopyQuestion)

                                myCopyQuestion.Add(FindQuestion(oW, "Species-Finish-Color", "Interior Frame Color"))
                                myCopyQuestion.Add(FindQuestion(oW, "Species-Finish-Color", "Interior Color"))
                                UnitTypeQAChange_SetNewAnswer(FindQuestion(oW, "Species-Finish-Color", "Interior Sash Color"), myCopyQuestion)

                        End Select
                        ' This runs for any new answer once the old one was Complete Unit, not
                        ' only for Sash Only. The key ends in the window ID; for a window whose ID
                        ' prints as 7 it is RunningUnitTypeChangeFromCompleteUnit::7. Only the
                        ' first such change is stored, because an existing key is left untouched.
                        If oW.PropertyBag IsNot Nothing Then
                            If Not oW.PropertyBag.ContainsKey("RunningUnitTypeChangeFromCompleteUnit::" & oW.ID.ToString) Then
                                CSSharedFunctions.AddToPropertyBag(oW.PropertyBag, "RunningUnitTypeChangeFromCompleteUnit::" & oW.ID.ToString, NewQuestion.CurrentAnswerBackendName)
                            End If
                        End If
                End Select
            End If
        End If

    End Sub

    ''' <summary>
    ''' Decides how one sash question is updated. A visible target keeps its answer and only has
    ''' AnsweredBy set to 0. A hidden target takes the first usable answer from the candidates and
    ''' then also gets AnsweredBy 0; if no candidate works it is left unchanged. The list is passed
    ''' ByRef and cleared on every call, even when the target is Nothing.
    ''' </summary>
    Private Sub UnitTypeQAChange_SetNewAnswer(ByVal oQ As WeltaRia.Question, ByRef oQCopyList As List(Of WeltaRia.Question))
        If oQ IsNot Nothing Then
            If oQ.Visible Then
                oQ.AnsweredBy = 0
            Else


                For Each oQ2 As Question In oQCopyList
                    If True = UnitTypeQAChange_SetNewAnswer2(oQ, oQ2) Then
                        oQ.AnsweredBy = 0
                        Exit For
                    End If
                Next

            End If
        End If
        ' Clearing here is what keeps the caller's shared list from carrying candidates into the
        ' next sash question.
        oQCopyList.Clear()
    End Sub

    ''' <summary>
    ''' Returns True after copying, and only when the candidate exists, is visible and has an
    ''' answer, and the target has an answer keyed by the candidate's answer backend name. The
    ''' target is set to its own answer object, not the candidate's.
    ''' </summary>
    Private Function UnitTypeQAChange_SetNewAnswer2(ByVal oQ As WeltaRia.Question, ByVal oQCopy As WeltaRia.Question) As Boolean

        If oQCopy IsNot Nothing Then
            If oQCopy.Visible Then
                If oQCopy.CurrentAnswer IsNot Nothing Then
                    ' Matching is by backend name, so the two questions need not share answer
                    ' objects; a name the target lacks makes the copy fail.
                    If oQ.Answers(oQCopy.CurrentAnswerBackendName) IsNot Nothing Then
                        oQ.CurrentAnswer = oQ.Answers(oQCopy.CurrentAnswerBackendName)
                        Return True
                    End If
                End If
            End If
        End If

        Return False


    End Function
    ''' <summary>
    ''' Looks up a question by group name and question name on a window, returning Nothing when the
    ''' window is Nothing or when the group or question lookup gives Nothing. The overloads below
    ''' repeat this for wrappings, grille applications and glass.
    ''' </summary>
    Private Function FindQuestion(ByVal oWindow As WeltaRia.AWindow, ByVal strQuestionGroup As String, ByRef strQuestion As String) As WeltaRia.Question
        Dim oQG As WeltaRia.QuestionGroup = Nothing
        Dim oQ As WeltaRia.Question = Nothing

        'This function exists to stream line the GetCurrentBE usage in scripts.  
        ' Specific Window Type.
        If Not oWindow Is Nothing Then
            oQG = oWindow.QuestionGroups.Item(strQuestionGroup)

            If Not oQG Is Nothing Then
                oQ = oQG.Questions.Item(strQuestion)

                If Not oQ Is Nothing Then
                    Return oQ
                End If

            End If

        End If

        Return Nothing

    End Function


    Private Function FindQuestion(ByVal oWrapping As WeltaRia.AVSAWrapping, ByVal strQuestionGroup As String, ByRef strQuestion As String) As WeltaRia.Question
        Dim oQG As WeltaRia.QuestionGroup = Nothing
        Dim oQ As WeltaRia.Question = Nothing

        'This function exists to stream line the GetCurrentBE usage in scripts.  
        ' Specific Window Type.
        If Not oWrapping Is Nothing Then
            oQG = oWrapping.QuestionGroups.Item(strQuestionGroup)

            If Not oQG Is Nothing Then
                oQ = oQG.Questions.Item(strQuestion)

                If Not oQ Is Nothing Then
                    Return oQ
                End If

            End If

        End If

        Return Nothing

    End Function

    ''' <summary>
    ''' Grille application questions are looked up directly on the application, so no group name is
    ''' taken.
    ''' </summary>
    Private Function FindQuestion(ByVal oGA As AGrilleApp, ByRef strQuestion As String) As WeltaRia.Question
        Dim oQ As WeltaRia.Question = Nothing

        'This function exists to stream line the GetCurrentBE usage in scripts.  
        ' Specific Window Type.
        If Not oGA Is Nothing Then
            oQ = oGA.Questions.Item(strQuestion)

            If Not oQ Is Nothing Then
                Return oQ
            End If
        End If
        Return Nothing

    End Function

    ''' <summary>
    ''' Glass questions are likewise looked up without a group level.
    ''' </summary>
    Private Function FindQuestion(ByVal oGlass As Glass, ByRef strQuestion As String) As WeltaRia.Question
        Dim oQ As WeltaRia.Question = Nothing

        'This function exists to stream line the GetCurrentBE usage in scripts.  
        ' Specific Window Type.
        If Not oGlass Is Nothing Then
            oQ = oGlass.Questions.Item(strQuestion)

            If Not oQ Is Nothing Then
                Return oQ
            End If
        End If
        Return Nothing

    End Function


    ''' <summary>
    ''' With no body and no call to MyBase, the inherited filtering is skipped for every window
    ''' passed in.
    ''' </summary>
    Protected Overrides Sub StileRailDoorGrilleFiltering(ByVal SourceWindow As WeltaRia.AWindow)
        'PK210 Does not have "Style Rail Door Entry" section in Create Window.cs
        'Therefore we do not want to run this for stile rail and door items.
    End Sub

    ''' <summary>
    ''' Runs the base grille application first, then works in a fixed order: per glass it sets help
    ''' images and display names, then it may clear grille bars, rebuilds descriptors, and finally
    ''' syncs hidden bar-size questions to the applied answers.
    ''' </summary>
    Public Overrides Sub AfterGrillesAppliedToWindow(ByVal SourceEngine As WeltaRia.Grille.AGrilleEngine, ByVal SourceWindow As WeltaRia.AWindow)
        MyBase.AfterGrillesAppliedToWindow(SourceEngine, SourceWindow)

        'Adding Grille Division Type questions for Every application.
        Dim intGlassCount As Integer
        Dim blnIsCustomItemProduct As Boolean
        Dim blnIsOtherShape As Boolean
        Dim blnIsOtherMilenixItem As Boolean

        Dim blnIsStandardEngine As Boolean = True

        'Questions for custom window products in script library.
        blnIsCustomItemProduct = CSSharedFunctions.CC_IsCustomUnit(SourceWindow)

        'Questions for Shape Assist Craftsman Window Products.
        blnIsOtherShape = CSSharedFunctions.CC_IsOtherShape(SourceWindow)

        'Questions for other specific products
        blnIsOtherMilenixItem = CSSharedFunctions.CC_IsOtherMilenixItem(SourceWindow)

        ' intGlassCount is the one-based position of the current glass. It rises after every
        ' glass, even one with no matching question, so display names follow glass order.
        intGlassCount = 1

        For Each l_Glass As Glass In SourceWindow.glass
            For Each q As Question In l_Glass.Questions
                Select Case q.BackendName
                    Case "Grille Division Type"
                        'run naming convention.

                        'Adding images to Grille Division Type Answers
                        For Each oAnswer As Answer In q.Answers
                            ' Only the None answer gets its own image; every other answer gets the
                            ' default image, replacing whatever was set before.
                            If oAnswer.BackendName = "None" Then
                                oAnswer.HelpImage = "QA\Milenix\Images\General\Ghostbuster.gif"
                            Else
                                oAnswer.HelpImage = "QA\Milenix\Images\General\DefaultImage.jpg"
                            End If
                        Next

                        ' Renaming happens only for custom units or other shapes with more than
                        ' one glass. For example, the second glass's question becomes "Glass 2
                        ' Grille Division Type", while single-glass windows keep their display
                        ' names.
                        If (blnIsCustomItemProduct Or blnIsOtherShape) And SourceWindow.glass.Count > 1 Then
                            'name question by glass.
                            q.DisplayName = "Glass " & intGlassCount.ToString & " " & q.BackendName

                        End If

                        'Adding images to  Number High and Number Wide Answers
                    Case "Number Wide", "Number High"
                        For Each oAnswer As Answer In q.Answers
                            Dim myBE As String = oAnswer.BackendName
                            ' The image file is named after the answer backend name. For example,
                            ' answer "3" uses "QA\Milenix\Images\General\3.gif".
                            oAnswer.HelpImage = "QA\Milenix\Images\General\" & myBE & ".gif"
                        Next

                        ' Same naming rule as for Grille Division Type; the third glass, for
                        ' example, gets "Glass 3 Number High".
                        If (blnIsCustomItemProduct Or blnIsOtherShape) And SourceWindow.glass.Count > 1 Then
                            'name question by glass.
                            q.DisplayName = "Glass " & intGlassCount.ToString & " " & q.BackendName
                        End If

                        'Adding images to Special Grid Pattern Answers
                    Case "Special Grid Pattern Approval"
                        For Each oAnswer As Answer In q.Answers
                            Dim myBE As String = oAnswer.BackendName
                            'PK Library 200 images are in the "QA\Milenix\Images" while 210 are in "QA\Milenix\Images\General"
                            'Using the version of this used by 210 in both PK Libraries because a single Script Library update will update both
                            'but a QA Library update will only affect the PK Library it is applied to.
                            oAnswer.HelpImage = "QA\Milenix\Images\General\" & myBE & ".gif"
                        Next

                    ' Other questions keep any help image they already have; only answers with an
                    ' empty image get the default.
                    Case Else
                        'Checking to see if default image is on QA.  If not we are going to add it.

                        For Each oAnswer As Answer In q.Answers
                            If oAnswer.HelpImage = "" Then
                                oAnswer.HelpImage = "QA\Milenix\Images\General\DefaultImage.jpg"
                            End If
                        Next
                End Select
            Next
            intGlassCount += 1
        Next

        'Clearing grille bars if SA Product Updating GA and it is only 1 piece.
        If (CSSharedFunctions.CC_IsCustomUnit(SourceWindow) Or CSSharedFunctions.CC_IsOtherShape(SourceWindow)) AndAlso SourceWindow.Grillepattern IsNot Nothing Then
            SourceWindow.Grillepattern.GrilleBars.Clear()
        End If

        'PK210 does not have stile, rail or door functinoality.
        'Manage Stile/Rail/Door Grille Common Descriptors, by glass.
        'Code for gridless Stile Rail Door:
        If SourceWindow.SubUnitType = WeltaRia.SubUnitTypes.Normal Then
            ' The engine flag is set True where it is declared, so this test passes whenever the
            ' window has at least one glass.
            If (blnIsStandardEngine = True And SourceWindow.glass.Count > 0) _
                   OrElse (blnIsStandardEngine = False And SourceWindow.glass.Count = 1) Then
                Dim strGrillePattern As String
                strGrillePattern = ""

                ' Without a grille pattern, the descriptor starts from an empty string instead of
                ' reading a missing pattern.
                If Not SourceWindow.Grillepattern Is Nothing Then
                    strGrillePattern = SourceWindow.Grillepattern.ToString
                End If

                For Each g As WeltaRia.Glass In SourceWindow.glass
                    ' The location from the shared library is cast to its enum. Only glass at
                    ' If_Applicable gets new descriptors, built from the pattern text, the
                    ' location name and each question's backend name; other glass keeps its
                    ' descriptors.
                    Dim myGlassLocation As SharedLibrary.GlassLocations = CType(SharedLibrary.GetStandardGlassLocation(SourceWindow, g), SharedLibrary.GlassLocations)
                    Select Case myGlassLocation
                        Case SharedLibrary.GlassLocations.If_Applicable
                            Dim strGlassDescriptor As String = strGrillePattern & "," & myGlassLocation.ToString & ","
                            'Foreach put together new common descriptor for Stile Rail Door at a glass level.
                            For Each oQ As Question In g.Questions
                                oQ.CommonDescriptor = strGlassDescriptor & "," & oQ.BackendName
                            Next

                    End Select

                Next
            End If
        End If


        If Not blnIsStandardEngine Then
            'Adding Order Requiremnets Questions for Stile/Rail/Door.
            If SourceWindow.SubUnitType = WeltaRia.SubUnitTypes.Normal AndAlso SourceWindow.glass.Count > 1 Then
                Dim strGlassDescriptor As String
                For Each g As WeltaRia.Glass In SourceWindow.glass
                    Dim myGlassLocation As SharedLibrary.GlassLocations = CType(SharedLibrary.GetStandardGlassLocation(SourceWindow, g), SharedLibrary.GlassLocations)
                    strGlassDescriptor = myGlassLocation.ToString
                    Select Case myGlassLocation
                        Case SharedLibrary.GlassLocations.If_Applicable
                            'Foreach put together new common descriptor for Stile Rail Door at a glass level.
                            For Each oQ As Question In g.Questions
                                strGlassDescriptor = g.StartX & g.StartY & g.Width & g.Height
                                oQ.CommonDescriptor = strGlassDescriptor & " " & oQ.BackendName

                            Next
                    End Select
                Next
            End If

            If SourceWindow.ProductType.ToString.Contains("Stile") Then
                Dim intGlassNumber As Integer = 1
                For Each oGlass As Glass In SourceWindow.glass
                    If oGlass.Questions.Count > 0 Then
                        For Each oQ As Question In oGlass.Questions
                            oQ.CommonDescriptor = intGlassNumber & oQ.BackendName
                        Next
                    End If
                    intGlassNumber += 1
                Next
            End If
        End If

        'PK210 can have glass specific grille options.
        If SourceWindow.Grilleapp.GAI Then
            'GAI is 0 when Capture/None is selected.
            Dim oBS As Question = SourceWindow.Grilleapp.Questions("Bar Size")
            ' Bar-size sync runs only when both bar size questions exist, a second size other than
            ' None is chosen, and it differs from the first size. Otherwise the hidden per-bar
            ' questions are left as they are.
            Dim oSecondBS As Question = SourceWindow.Grilleapp.Questions("Second Bar Size")

            If oBS IsNot Nothing AndAlso oSecondBS IsNot Nothing Then
                If oSecondBS.CurrentAnswerBackendName <> "None" Then
                    If oSecondBS.CurrentAnswerBackendName <> oBS.CurrentAnswerBackendName Then
                        For Each oGlass As Glass In SourceWindow.glass
                            Dim oNumberWideQ As Question = oGlass.Questions("Number Wide")
                            Dim oNumberHighQ As Question = oGlass.Questions("Number High")

                            Dim NumWide As Integer
                            Dim NumHigh As Integer
                            Const intMillionMax As Integer = 20

                            If oNumberWideQ IsNot Nothing Then
                                ' An answer that does not parse as an integer makes TryParse store
                                ' 0.
                                Integer.TryParse(oNumberWideQ.CurrentAnswerBackendName, NumWide)
                            End If

                            If oNumberHighQ IsNot Nothing Then
                                Integer.TryParse(oNumberHighQ.CurrentAnswerBackendName, NumHigh)
                            End If

                            ' NumWide panes need NumWide minus 1 vertical bars. For example, 3
                            ' wide copies the answers of Vertical Applied 1 and 2 into hidden
                            ' Vertical Bar Size 1 and 2, and the next loop removes sizes 3 through
                            ' 20. A count of 0 or 1 adds nothing here.
                            For index As Integer = 1 To NumWide - 1
                                Dim oVQuestion As Question = oGlass.Questions("Vertical Applied " & index)
                                If oVQuestion IsNot Nothing AndAlso _
                                    oVQuestion.CurrentAnswer IsNot Nothing Then
                                    AddQuestionToGlass(oGlass, "Vertical Bar Size " & index.ToString, oVQuestion.CurrentAnswer.DisplayName)
                                End If
                            Next

                            ' The loop starts at NumWide, so size questions left from an earlier,
                            ' larger count are dropped; 20 is the highest index cleaned up.
                            For index As Integer = NumWide To intMillionMax
                                Dim oExistQ As Question = oGlass.Questions("Vertical Bar Size " & index)
                                If oExistQ IsNot Nothing Then
                                    oGlass.Questions.Remove(oExistQ)
                                End If
                            Next

                            ' Horizontal bars follow the same rule using Number High; for example,
                            ' 2 high keeps only Horizontal Bar Size 1 and removes sizes 2 through
                            ' 20.
                            For index As Integer = 1 To NumHigh - 1
                                Dim oVQuestion As Question = oGlass.Questions("Horizontal Applied " & index)
                                If oVQuestion IsNot Nothing AndAlso _
                                    oVQuestion.CurrentAnswer IsNot Nothing Then
                                    AddQuestionToGlass(oGlass, "Horizontal Bar Size " & index.ToString, oVQuestion.CurrentAnswer.DisplayName)
                                End If
                            Next


                            For index As Integer = NumHigh To intMillionMax
                                Dim oExistQ As Question = oGlass.Questions("Horizontal Bar Size " & index)
                                If oExistQ IsNot Nothing Then
                                    oGlass.Questions.Remove(oExistQ)
                                End If
                            Next

                        Next
                    End If
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Base logic runs first, then UpdateCalculatedNFRCValues is called for each window of the
    ''' engine; a Nothing engine only skips the loop.
    ''' </summary>
    Public Overrides Sub AfterGrillesApplied(ByVal SourceEngine As WeltaRia.Grille.AGrilleEngine)
        MyBase.AfterGrillesApplied(SourceEngine)
        If Not SourceEngine Is Nothing Then
            For Each oWindow As AWindow In SourceEngine.Windows
                UpdateCalculatedNFRCValues(oWindow)
            Next
        End If
    End Sub

    ''' <summary>
    ''' Filters every mull of the parent window group before the base fill runs, and the counter
    ''' times both together. The counter lookup reads Windows(0), so the window set must hold at
    ''' least one window.
    ''' </summary>
    Public Overrides Sub AfterWindowsetFillWindows(ByVal SourceWindowset As WeltaRia.AWindowset)
        Dim myCounter As CommonLibrary.ParadigmPerformance = Nothing
        If (SourceWindowset.Windows(0).ParentCommon IsNot Nothing) AndAlso (SourceWindowset.Windows(0).ParentCommon.paradigmPerformanceList IsNot Nothing) Then
            myCounter = SourceWindowset.Windows(0).ParentCommon.paradigmPerformanceList.AddCounter("PK Library 210", "AfterWindowSetFillWindows")
            myCounter.Start()
        End If

        For Each m As WeltaRia.Mull In SourceWindowset.ParentWindowGroup.mulls
            MullFiltering(SourceWindowset.ParentWindowGroup, SourceWindowset, m)
        Next

        MyBase.AfterWindowsetFillWindows(SourceWindowset)
        If (myCounter IsNot Nothing) Then
            myCounter.Stop()
        End If
    End Sub


    ''' <summary>
    ''' Creates the named question on the glass when it is missing, as a hidden string question
    ''' whose backend name is its name. The value is overwritten on every call, so repeated grille
    ''' passes update the question rather than add another.
    ''' </summary>
    Private Sub AddQuestionToGlass(ByVal SourceGlass As Glass, ByVal QuestionName As String, ByVal QuestionAnswer As String)
        'Checks if Question Exists.  If not it creates the question.
        Dim oNew As Question = SourceGlass.Questions(QuestionName)

        If oNew Is Nothing Then
            oNew = New Question(QuestionName)
            oNew.BackendName = QuestionName
            oNew.QuestionType = WeltaRia.QuestionTypes.[String]
            oNew.Visible = False
            SourceGlass.Questions.Add(oNew)
        End If

        oNew.CurrentStringValue = QuestionAnswer

    End Sub


    ''' <summary>
    ''' Boolean form of the lookup. oQ is reset to Nothing first, so a failed search never leaves an
    ''' older question in the caller's variable; True means oQ holds the found question.
    ''' </summary>
    Private Function FindQuestion(ByVal oQG As QuestionGroup, ByVal strQuestion As String, ByRef oQ As Question) As Boolean

        oQ = Nothing

        If Not oQG Is Nothing Then
            oQ = oQG.Questions(strQuestion)
        End If

        If Not oQ Is Nothing Then
            Return True
        End If

        Return False
    End Function

    ''' <summary>
    ''' When the first window of the first window set has a series name containing the checked text,
    ''' the mull type becomes Lite unless the Performance answer contains Energy Performance or
    ''' equals Non-Impact. A group with no window sets or windows leaves the mull as it was. The
    ''' base initializer runs afterward, with the mull already updated.
    ''' </summary>
    Public Overrides Sub InitializeMull(ByVal mull As Mull, ByVal wg As AWindowGroup, ByVal wset As AWindowset)
        'TFS 311 - Set the mull type to lite only for Windquest line
        If (wg IsNot Nothing) AndAlso (wg.WindowSets.Count > 0) AndAlso (wg.WindowSets(0).Windows.Count > 0) AndAlso (wg.WindowSets(0).Windows(0).SeriesName.Contains("Windquest")) Then
            Dim windquestWindowType As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(wg.WindowSets(0).Windows(0), "Performance", "Performance", True, "")
            If (Not windquestWindowType.Contains("Energy Performance")) And (windquestWindowType <> "Non-Impact") Then
                mull.MullType = WeltaRia.MullTypes.Lite
            End If
        End If

        MyBase.InitializeMull(mull, wg, wset)
    End Sub

    ''' <summary>
    ''' After the base logic, a GAI change between two non-null apps adds a flag to the window
    ''' property bag. The key joins the window ID with fixed text; for a window whose ID prints as 7
    ''' it reads "7 User Triggered PK210.AfterGrilleAppChangedLogic". The key is added only once, so
    ''' later changes neither fail nor overwrite it.
    ''' </summary>
    Public Overrides Sub AfterGrilleAppChangedLogic(ByVal NewApp As WeltaRia.AGrilleApp, ByVal OldApp As WeltaRia.AGrilleApp, ByVal SourceWindow As WeltaRia.AWindow)
        MyBase.AfterGrilleAppChangedLogic(NewApp, OldApp, SourceWindow)

        If (NewApp IsNot Nothing) _
            AndAlso (OldApp IsNot Nothing) _
            AndAlso (NewApp.GAI <> OldApp.GAI) Then
            Dim ht As Hashtable = SourceWindow.PropertyBag

            If ht IsNot Nothing Then

                'TFS 2078 
                Dim key As String = SourceWindow.ID.ToString & " " & "User Triggered" & " " & "PK210" & "." & "AfterGrilleAppChangedLogic"
                If Not ht.Contains(key) Then
                    Dim value As Boolean = True
                    ht.Add(key, value)
                End If


            End If
        End If
    End Sub

End Class
