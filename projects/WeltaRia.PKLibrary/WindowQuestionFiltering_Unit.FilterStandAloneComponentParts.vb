' Narrows a window's component-parts questions to the answers that a lookup table allows for the
' part chosen. The method first requires ten of its question objects to exist. It then asks a
' series of CC_ checks which kind of standalone component part the window holds. Only for a
' generic standalone part that matches none of the specific kinds does it show the Series question
' and filter the dependent questions: for each one it hides every answer and re-shows those for
' which PK_LookupAttribute returns "True", keyed by a table tag, a key and an attribute name. The
' Size question's current value then decides whether the part-length entry is shown, and the
' listed questions are validated whether or not any filtering happened.
Imports TormeVex
Imports System.Math

Partial Public Class WindowQuestionFiltering_Unit
    Inherits WeltaRia.VSAPKLibrary

    ''' <summary>
    ''' Every question is received ByRef, but none is reassigned here; only its Visible flag and its
    ''' answers' visibility change, so the caller sees the effect on the same objects. ClipType is
    ''' used only in the final validation.
    ''' </summary>
    Private Sub FilterStandAloneComponentParts(ByVal SourceWindow As WeltaRia.AWindow, _
                                                ByRef Series As WeltaRia.Question, _
                                                ByRef SubCategory As WeltaRia.Question, _
                                                ByRef PartCategory As WeltaRia.Question, _
                                                ByRef Width As WeltaRia.Question, _
                                                ByRef Color As WeltaRia.Question, _
                                                ByRef FinishType As WeltaRia.Question, _
                                                ByRef Length As WeltaRia.Question, _
                                                ByRef SpecifyPartLength As WeltaRia.Question, _
                                                ByRef ClipType As WeltaRia.Question, _
                                                ByRef Type As WeltaRia.Question, _
                                                ByRef Size As WeltaRia.Question _
                                                )

        ' A missing question among these ten ends the method before any visibility change or
        ' validation; ClipType is not part of this check.
        If Series Is Nothing Then Exit Sub
        If SubCategory Is Nothing Then Exit Sub
        If PartCategory Is Nothing Then Exit Sub
        If Width Is Nothing Then Exit Sub
        If Color Is Nothing Then Exit Sub
        If FinishType Is Nothing Then Exit Sub
        If Length Is Nothing Then Exit Sub
        If Size Is Nothing Then Exit Sub
        If SpecifyPartLength Is Nothing Then Exit Sub
        If Type Is Nothing Then Exit Sub

        Dim isStandAloneComponentParts As Boolean
        Dim isStandAloneComponentPartsCoilStock As Boolean
        Dim isStandAloneComponentPartsClips As Boolean
        Dim isStandAloneComponentPartsScrews As Boolean
        Dim isStandAloneComponentPartsSilicone As Boolean
        Dim isStandAloneComponentPartsSealants As Boolean
        Dim isStandAloneComponentPartsStain As Boolean
        Dim isStandAloneComponentPartsHinges As Boolean
        Dim isStandAloneComponentPartsDoorHandleSets As Boolean
        Dim isStandAloneComponentPartsDoorLockingHardware As Boolean
        Dim isStandAloneComponentPartsScreen As Boolean
        Dim isStandAloneComponentPartsWindowOpHrdw As Boolean
        Dim isStandAloneComponentPartsWstp As Boolean
        Dim isStandAloneComponentPartsDoorStrikes As Boolean
        Dim isStandAloneComponentPartsAluminumExtrusion As Boolean
        Dim isStandAloneComponentPartsVinylExtrusion As Boolean
        Dim isStandAloneComponentPartsWoodPart As Boolean
        Dim band As Boolean
        Dim wtag As Object
        'Default variables
        Dim def1 As String = "-"
        ' Each defN is the lookup key for one question: def1 Color, def2 Size, def3 Type, def4
        ' Length, def5 Width, def6 FinishType. xtag is the table tag they share, and each filter
        ' section below runs only while its key and xtag are both non-empty.
        Dim def2 As String = "-"
        Dim def3 As String = "-"
        Dim def4 As String = "-"
        Dim def5 As String = "-"
        Dim def6 As String = "-"
        Dim xtag As String = ""
        Dim strtag As String = "-"
        ' SugQn stays "-" and is passed as the last argument of the SubCategory lookup.
        Dim SugQn As String = "-"

        band = False
        ' Set near the end from the Size question's current value; it decides whether
        ' SpecifyPartLength is shown.
        Dim SpecfyLength As Boolean = False

        'Execution processes here
        isStandAloneComponentParts = CC_IsStandAloneComponentParts(SourceWindow)
        ' All part-kind flags are computed from SourceWindow before any decision, so the band test
        ' below sees every kind at once.
        isStandAloneComponentPartsCoilStock = CC_IsStandAloneComponentPartsCoilStock(SourceWindow)
        isStandAloneComponentPartsClips = CC_IsStandAloneComponentPartsClips(SourceWindow)
        isStandAloneComponentPartsScrews = CC_IsStandAloneComponentPartsScrews(SourceWindow)
        isStandAloneComponentPartsSilicone = CC_IsStandAloneComponentPartsSilicone(SourceWindow)
        isStandAloneComponentPartsSealants = CC_IsStandAloneComponentPartsSealants(SourceWindow)
        isStandAloneComponentPartsStain = CC_IsStandAloneComponentPartsStain(SourceWindow)
        isStandAloneComponentPartsHinges = CC_IsStandAloneComponentPartsHinges(SourceWindow)
        isStandAloneComponentPartsDoorHandleSets = CC_IsStandAloneComponentPartsDoorHandleSets(SourceWindow)
        isStandAloneComponentPartsDoorLockingHardware = CC_IsStandAloneComponentPartsDoorLockingHardware(SourceWindow)
        isStandAloneComponentPartsScreen = CC_IsStandAloneComponentPartsScreen(SourceWindow)
        isStandAloneComponentPartsWindowOpHrdw = CC_IsStandAloneComponentPartsWindowOpHrdw(SourceWindow)
        isStandAloneComponentPartsWstp = CC_IsStandAloneComponentPartsWstp(SourceWindow)
        isStandAloneComponentPartsWstp = CC_IsStandAloneComponentPartsWstp(SourceWindow)
        isStandAloneComponentPartsDoorStrikes = CC_IsStandAloneComponentPartsDoorStrikes(SourceWindow)
        isStandAloneComponentPartsAluminumExtrusion = CC_IsStandAloneComponentPartsAluminumExtrusion(SourceWindow)
        isStandAloneComponentPartsVinylExtrusion = CC_IsStandAloneComponentPartsVinylExtrusion(SourceWindow)
        isStandAloneComponentPartsWoodPart = CC_IsStandAloneComponentPartsWoodPart(SourceWindow)
        ' band is True only when the window is a standalone component part and none of the
        ' specific-kind checks match. For example, a part that CC_IsStandAloneComponentPartsScrews
        ' reports as screws leaves band False, so nothing is shown or filtered and only the
        ' validation calls run.
        If isStandAloneComponentParts And Not (isStandAloneComponentPartsScrews) And Not (isStandAloneComponentPartsSilicone) And Not (isStandAloneComponentPartsSealants) And Not (isStandAloneComponentPartsClips) And Not (isStandAloneComponentPartsCoilStock) And Not (isStandAloneComponentPartsStain) And Not (isStandAloneComponentPartsScrews) And Not (isStandAloneComponentPartsHinges) And Not (isStandAloneComponentPartsDoorHandleSets) And Not (isStandAloneComponentPartsScreen) And Not (isStandAloneComponentPartsWindowOpHrdw) And Not (isStandAloneComponentPartsWstp) And Not (isStandAloneComponentPartsDoorHandleSets) And Not (isStandAloneComponentPartsWstp) And Not (isStandAloneComponentPartsDoorStrikes) And Not (isStandAloneComponentPartsDoorLockingHardware) And Not (isStandAloneComponentPartsWoodPart) And Not (isStandAloneComponentPartsAluminumExtrusion) And Not (isStandAloneComponentPartsVinylExtrusion) Then
            band = True
        End If
        If band Then

            ' Each of these blocks sets the keys and the table tag for one part kind, which the
            ' later sections read through def1 to def6 and xtag.
            If isStandAloneComponentPartsCoilStock Then
                def1 = "Coil Stock"
                def2 = "Coil Stock"
                def5 = "Coil Stock"
                def6 = "Coil Stock"
                xtag = "333"
            End If


            ' Silicone fills def3 for the Type lookup and def1 for the Color lookup, because the
            ' chosen Type later supplies the Color attribute name.
            If isStandAloneComponentPartsSilicone Then
                def3 = "Silicone"
                def1 = "Silicone"
                xtag = "334"
            End If

            If isStandAloneComponentPartsStain Then
                def1 = "Stain"
                def2 = "Stain"
                xtag = "335"
            End If

            ' Clips sets only def3 and the tag; the Size section replaces its key with the chosen
            ' clip type.
            If isStandAloneComponentPartsClips Then
                def3 = "Clips"
                xtag = "337"
            End If



            ' Series is shown with every answer available and is not filtered by any lookup.
            Series.Visible = True
            Series.ShowAllAnswers()
            ' wtag is the table tag for the SubCategory lookup and is separate from xtag, so this
            ' section does not depend on the part-kind blocks above.
            wtag = "330"

            Dim temp As String

            'Code for SubCategory Question
            If Not SubCategory Is Nothing AndAlso wtag <> "" Then
                Dim pquest As String
                Dim ptemp As Object
                ' The chosen Component Series back-end value becomes the lookup key, so
                ' SubCategory answers follow the Series selection. This lookup passes the answer's
                ' back-end name in the attribute position and SugQn last, in a different argument
                ' order from the other sections.
                pquest = GetQuestionCurrentBackEndValue(SourceWindow, "Component Parts", "Component Series", True, "")
                ptemp = pquest
                SubCategory.Visible = True
                ' Hiding all answers first means only answers whose lookup returns exactly the
                ' string "True" stay visible; any other return keeps the answer hidden.
                SubCategory.HideAllAnswers()
                Dim ans1 As WeltaRia.Answer
                Dim ans As String
                For Each ans1 In CType(SubCategory.Answers, ZALDETIAArrayList3)
                    ans = PK_LookupAttribute(SourceWindow, wtag, ptemp, ans1.BackendName, SugQn)
                    If ans = "True" Then
                        ans1.Visible = True
                    End If
                Next

            End If

            'Code for Length Question

            If Not Length Is Nothing AndAlso (def4 <> "" And xtag <> "") Then
                ' def4 is not reassigned anywhere in the method, so Length is looked up with the
                ' key it was initialised with.
                strtag = "Length"
                Length.Visible = True
                Length.HideAllAnswers()
                Dim ans1 As WeltaRia.Answer
                Dim ans As String
                For Each ans1 In CType(Length.Answers, ZALDETIAArrayList3)
                    ans = PK_LookupAttribute(SourceWindow, xtag, def4, strtag, ans1.BackendName)
                    If ans = "True" Then
                        ans1.Visible = True
                    End If
                Next




            End If
            'Type Question
            If isStandAloneComponentPartsSilicone Then
                ' Type is filtered only for silicone, keyed by def3 with the attribute name
                ' "Type".
                If def3 <> "" And xtag <> "" Then
                    strtag = "Type"
                    Type.Visible = True
                    Type.HideAllAnswers()
                    Dim ans1 As WeltaRia.Answer
                    Dim ans As String
                    For Each ans1 In CType(Type.Answers, ZALDETIAArrayList3)
                        ans = PK_LookupAttribute(SourceWindow, xtag, def3, strtag, ans1.BackendName)
                        If ans = "True" Then
                            ans1.Visible = True
                        End If
                    Next
                End If
            End If

            'Color Question
            If Not def1 = "" And Not xtag = "" Then
                strtag = "Color"
                If isStandAloneComponentPartsSilicone Then
                    ' For silicone the attribute name is the current Type back-end value instead
                    ' of "Color", so Color has to be filtered after Type. The value chosen for
                    ' Type is then passed as the attribute for every Color answer.
                    strtag = GetQuestionCurrentBackEndValue(SourceWindow, "Component Parts", "Type", True, "")
                End If
                Color.Visible = True
                Color.HideAllAnswers()
                Dim ans1 As WeltaRia.Answer
                Dim ans As String
                For Each ans1 In CType(Color.Answers, ZALDETIAArrayList3)

                    ans = PK_LookupAttribute(SourceWindow, xtag, def1, strtag, ans1.BackendName)

                    If ans = "True" Then
                        ans1.Visible = True
                    End If
                Next
            End If

            'Size Question
            If Not def2 = "" And Not xtag = "" Then
                strtag = "Size"
                If isStandAloneComponentPartsClips Then
                    ' For clips the key becomes the current Clip Type back-end value in place of
                    ' def2. The outer test checked def2 before this replacement, so the new key is
                    ' not tested for being empty.
                    def2 = GetQuestionCurrentBackEndValue(SourceWindow, "Component Parts", "Clip Type", True, "")
                End If
                Size.Visible = True
                Size.HideAllAnswers()
                Dim ans1 As WeltaRia.Answer
                Dim ans As String
                For Each ans1 In CType(Size.Answers, ZALDETIAArrayList3)
                    ans = PK_LookupAttribute(SourceWindow, xtag, def2, strtag, ans1.BackendName)
                    If ans = "True" Then
                        ans1.Visible = True
                    End If
                Next
            End If

            'Width Question
            If Not def5 = "" And Not xtag = "" Then
                ' Width is keyed by def5 and FinishType below by def6, the two keys that the Coil
                ' Stock block sets along with def1 and def2.
                strtag = "Width"
                Width.Visible = True
                Width.HideAllAnswers()
                Dim ans1 As WeltaRia.Answer
                Dim ans As String

                For Each ans1 In CType(Width.Answers, ZALDETIAArrayList3)
                    ans = PK_LookupAttribute(SourceWindow, xtag, def5, strtag, ans1.BackendName)
                    If ans = "True" Then
                        ans1.Visible = True
                    End If
                Next
            End If

            'FinishType Question
            If Not def6 = "" And Not xtag = "" Then
                strtag = "Finish Type"
                FinishType.Visible = True
                FinishType.HideAllAnswers()
                Dim ans1 As WeltaRia.Answer
                Dim ans As String
                For Each ans1 In CType(FinishType.Answers, ZALDETIAArrayList3)
                    ans = PK_LookupAttribute(SourceWindow, xtag, def6, strtag, ans1.BackendName)

                    If ans = "True" Then
                        ans1.Visible = True
                    End If
                Next
            End If

            ' Read after all filtering. A Size value containing "Specify", for example "Specify
            ' Length", shows SpecifyPartLength, and any other value hides it. String.Contains is
            ' case-sensitive, so "specify" in lower case would not match.
            temp = GetQuestionCurrentBackEndValue(SourceWindow, "Component Parts", "Size", True, "")

            If temp.Contains("Specify") Then
                SpecfyLength = True
            End If

            If Not SpecifyPartLength Is Nothing Then
                If SpecfyLength Then
                    SpecifyPartLength.Visible = True
                Else
                    SpecifyPartLength.Visible = False
                End If
            End If


        End If

        'Validate all the questions
        ValidateCurrentQuestion(Series, Nothing)
        ' These calls run whether or not band was set, so the questions are validated even when
        ' nothing was filtered. Size and Type, though filtered above, are not among the questions
        ' passed to ValidateCurrentQuestion.
        ValidateCurrentQuestion(SubCategory, Nothing)
        ValidateCurrentQuestion(PartCategory, Nothing)
        ValidateCurrentQuestion(Width, Nothing)
        ValidateCurrentQuestion(Color, Nothing)
        ValidateCurrentQuestion(FinishType, Nothing)
        ValidateCurrentQuestion(Length, Nothing)
        ValidateCurrentQuestion(SpecifyPartLength, Nothing)
        ValidateCurrentQuestion(ClipType, Nothing)

    End Sub

End Class
