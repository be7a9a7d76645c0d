' Filtering routines that set the visibility and current answer of hinge-related questions from
' the current state of a window. Each routine exits at once when its question is Nothing. It reads
' product flags from the CC_ helpers and other questions' answers through
' GetQuestionCurrentBackEndValue, then shows or hides the question and its answers. Each one ends
' with ValidateCurrentQuestion. The results depend on earlier questions already having answers:
' hinge colour reads Hinge Type, apply hinges reads Hinge Color, and the holder colour reads the
' holder answer. Callers should filter those questions first.
Imports TormeVex
Imports WeltaRia
Imports PKLibrary

Partial Public Class WindowQuestionFiltering_Hardware_Accessories
    Inherits VSAPKLibrary


    ''' <summary>
    ''' Works in five phases. It picks a lookup code from the product and hinge type, and uses that
    ''' code to choose which colour answers are visible. It then remaps some selected colours to
    ''' replacements and decides whether to hide the whole question. Last come the translation
    ''' remaps and the Frame Only or Sash Only answer rules, followed by validation.
    ''' </summary>
    Private Sub Filter_HingeColorQuestion(ByVal SourceWindow As AWindow, ByRef HingeColor As WeltaRia.Question)
        If HingeColor Is Nothing Then Exit Sub


        'Declare New Variables
        Dim IsInteriorDoor As Boolean
        Dim Is4500 As Boolean
        Dim IsCasement As Boolean
        Dim IsComponentParts As Boolean
        Dim IsComponentPartHardware As Boolean

        Dim IsVistaLuxe As Boolean
        Dim IsVistaLuxeAL As Boolean
        Dim IsPivotDoor As Boolean
        Dim IsNewKDoorPanels As Boolean
        Dim IsTeutonicEntranceDoor As Boolean
        Dim IsExteriorDoor As Boolean
        Dim IsFSCExteriorDoor As Boolean
        Dim IsInswingCasement As Boolean
        Dim IsInswingFrenchCasement As Boolean
        Dim IsFoldingProduct As Boolean
        Dim IsLiftandSlide As Boolean
        Dim IsMultiSlide As Boolean
        Dim IsSlidingDoor As Boolean
        Dim IsAllStat As Boolean
        Dim IsUltra As Boolean
        Dim IsVinyl As Boolean
        Dim IsLatitude As Boolean
        Dim IsVivante As Boolean


        Dim UnitTypeResponse As String
        Dim SashMaterial As String
        Dim HingeTypeResponse As String
        Dim ThicknessResponse As String
        Dim FrameThicknessResponse As String
        Dim CPQuestionAnswer As String
        Dim StationaryPanelsQuestionResponse As String
        Dim IncludeFoldingHardwareKitResponse As String

        ' Only a few branches of the hinge-type chain fill this list, so it is empty for most
        ' units; it is handed to ValidateInternalAnswers at the end.
        Dim ColorsAllowed As New System.Collections.Generic.List(Of String)
        ' An empty code means no attribute lookup runs, so answer visibility is left as it was on
        ' entry unless a later rule changes it.
        Dim HingeColorCode As String = ""
        Dim MyHingeColorAnswer As WeltaRia.Answer

        Dim CurrentHingeColor As String
        Dim CurrentHingeColorValue As String = ""


        ' All product flags are read once up front, so every later rule sees the same window state
        ' even after this method changes the current answer.
        IsInteriorDoor = CC_IsInteriorDoor(SourceWindow)
        IsInswingCasement = CC_IsInswingCasement(SourceWindow)
        IsInswingFrenchCasement = CC_IsInswingFrenchCasement(SourceWindow)
        IsCasement = CC_IsCasementProduct(SourceWindow)
        IsFoldingProduct = CC_IsFoldingDoorOrWindow(SourceWindow)
        IsLiftandSlide = CC_IsLiftandSlide(SourceWindow)
        IsMultiSlide = CC_IsMultiSlide(SourceWindow)
        IsSlidingDoor = CC_IsSlidingDoor(SourceWindow)
        IsAllStat = CC_IsAllStat(SourceWindow)
        IsUltra = CC_IsUltra(SourceWindow)
        IsVinyl = CC_IsVinyl(SourceWindow)
        IsLatitude = CC_IsLatitude(SourceWindow)
        Is4500 = CC_Is4500(SourceWindow)
        IsVivante = CC_IsVivante(SourceWindow)
        IsComponentParts = CC_IsComponentParts(SourceWindow)
        IsComponentPartHardware = CC_IsComponentPartsHardware(SourceWindow)
        IsVistaLuxe = CC_IsVistaLuxe(SourceWindow)
        IsVistaLuxeAL = CC_IsVistaLuxeAL(SourceWindow)
        IsPivotDoor = CC_IsPivotDoor(SourceWindow)
        IsNewKDoorPanels = CC_IsNewKDoorPanels(SourceWindow)
        IsTeutonicEntranceDoor = CC_IsTeutonicEntranceDoor(SourceWindow)
        IsExteriorDoor = CC_IsExteriorDoor(SourceWindow)
        IsFSCExteriorDoor = CC_IsFSCExteriorDoor(SourceWindow)


        ' Backend values are compared as exact strings; doubled quotes in the literals below stand
        ' for inch marks, so "4"" x 4"" Ball Bearing" matches 4" x 4" Ball Bearing.
        SashMaterial = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Sash Material")
        HingeTypeResponse = GetQuestionCurrentBackEndValue(SourceWindow, "Hardware-Accessories", "Hinge Type")
        UnitTypeResponse = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Unit Type")
        ThicknessResponse = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Panel Thickness")
        FrameThicknessResponse = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Frame Thickness")
        StationaryPanelsQuestionResponse = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Stationary Panels")
        CPQuestionAnswer = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Component Part")

        IncludeFoldingHardwareKitResponse = GetQuestionCurrentBackEndValue(SourceWindow, "Hardware-Accessories", "Include Folding Hardware Kit")
        CurrentHingeColorValue = GetQuestionCurrentBackEndValue(SourceWindow, "Hardware-Accessories", "Hardware Color")

        ' Only the first matching branch runs, so order decides the code. A folding product that
        ' is also an inswing casement gets FD1, never IC1. Interior doors are settled before sash
        ' material is looked at. A fiberglass unit whose hinge type contains "Construction"
        ' reaches the Primed branch before any fiberglass branch.
        If IsVistaLuxeAL Or IsPivotDoor Then

            ' Only the question is hidden here and no code is chosen, but the Vivante and 4500
            ' overrides below can still set a code and run the lookup on the hidden question.
            HingeColor.Visible = False


        ElseIf IsUltra And IsFSCExteriorDoor Then

            'Set Color and Key Pkvalue to use for filtering
            HingeColorCode = "FSC-ADJ"

        ElseIf IsFoldingProduct Then

            ' CurrentHingeColor is reused here to hold the colour package; a package of "X" gives
            ' code "FD1-X", while "Specify Colors" or no answer gives plain "FD1".
            CurrentHingeColor = GetQuestionCurrentBackEndValue(SourceWindow, "Hardware-Accessories", "Hardware Color Package")
            If CurrentHingeColor = "Specify Colors" Or CurrentHingeColor = "" Then
                HingeColorCode = "FD1"
            Else
                HingeColorCode = "FD1" & "-" & CurrentHingeColor
            End If


        ElseIf IsInswingCasement Or IsInswingFrenchCasement Then

            ' Both inswing variants share one lookup code.
            HingeColorCode = "IC1"

        ElseIf IsInteriorDoor And HingeTypeResponse = "3-1/2"" x 3-1/2"" Ball Bearing" Then

            'Set Color and Key Pkvalue to use for filtering
            HingeColorCode = "ID3"

        ElseIf IsInteriorDoor And HingeTypeResponse = "4"" x 4"" Ball Bearing" Then

            'Set Color and Key Pkvalue to use for filtering
            HingeColorCode = "ID4"

        ElseIf IsInteriorDoor Then

            'Set Color and Key Pkvalue to use for filtering
            HingeColorCode = "ID1"

        ElseIf Not SashMaterial = "Fiberglass" And (HingeTypeResponse = "Adjustable Hinges") Then

            'Set Color and Key Pkvalue to use for filtering
            HingeColorCode = "ADJ"

            ' Chrome - PVD is allowed for every non-fiberglass adjustable hinge; the extra colours
            ' are added only when IsVistaLuxe holds.
            ColorsAllowed.Add("Chrome - PVD")

            'Added Special Green Picklist of Colors
            If IsVistaLuxe Then
                ColorsAllowed.Add("Antique Brass")
                ColorsAllowed.Add("Antique Nickel")
                ColorsAllowed.Add("Brushed Chrome - PVD")
                ColorsAllowed.Add("Gold Painted")
                ColorsAllowed.Add("No Hinges or Prep")
                ColorsAllowed.Add("Oil Rubbed")
                ColorsAllowed.Add("Silver")
                ColorsAllowed.Add("Smoky Gray - PVD")
                ColorsAllowed.Add("Solid Brass")
                ColorsAllowed.Add("Solid Brass - PVD")
            End If

        ElseIf Not SashMaterial = "Fiberglass" And (HingeTypeResponse = "4"" x 4"" Residential Grade") Then

            'Set Color and Key Pkvalue to use for filtering
            HingeColorCode = "STD"


            'Added Special Green Picklist of Colors
            If IsVistaLuxe Then
                ColorsAllowed.Add("Antique Brass")
                ColorsAllowed.Add("Antique Nickel")
                ColorsAllowed.Add("No Hinges or Prep")
                ColorsAllowed.Add("Oil Rubbed")
                ColorsAllowed.Add("Solid Brass")
                ColorsAllowed.Add("Stainless Steel")
            End If

        ElseIf HingeTypeResponse = "4"" x 4-1/2"" Ball Bearing Leaf Hinge" And IsVistaLuxe Then

            'Set Color and Key Pkvalue to use for filtering
            HingeColorCode = "VLBBL"

        ElseIf HingeTypeResponse = "Adjustable Offset Hinge" And IsVistaLuxe Then

            'Set Color and Key Pkvalue to use for filtering
            HingeColorCode = "VLOADJ"

            'Change hardware hinge parameter based on bead thickness
            If ThicknessResponse = "1 3/4""" Or FrameThicknessResponse = "1 3/4""" Then
                ' If either the panel or the frame thickness is 1 3/4", the code becomes VLOADJ2;
                ' any other pair of values keeps VLOADJ.
                HingeColorCode = "VLOADJ2"
            End If


        ElseIf Not SashMaterial = "Fiberglass" And (HingeTypeResponse = "4-1/2"" x 4-1/2"" Ball Bearing") Then

            'Set Color and Key Pkvalue to use for filtering
            HingeColorCode = "BB"

        ElseIf Not SashMaterial = "Fiberglass" And (HingeTypeResponse = "4"" x 4"" Ball Bearing Square Corner Commercial Grd") Then

            'Set Color and Key Pkvalue to use for filtering
            HingeColorCode = "BB4"

            'Added Special Green Picklist of Colors
            If IsVistaLuxe Then
                ' These extra colours differ from the ADJ and STD lists above, so each hinge type
                ' keeps its own list.
                ColorsAllowed.Add("Antique Brass")
                ColorsAllowed.Add("Dull Chrome")
                ColorsAllowed.Add("No Hinges or Prep")
                ColorsAllowed.Add("Oil Rubbed")
                ColorsAllowed.Add("Solid Brass")
                ColorsAllowed.Add("Stainless Steel")
            End If

        ElseIf Not SashMaterial = "Fiberglass" And (HingeTypeResponse = "Plain Bearing") Then

            'Set Color and Key Pkvalue to use for filtering
            HingeColorCode = "PB"

        ElseIf HingeTypeResponse.Contains("Construction") Then

            ' Any hinge type whose text contains "Construction" lands here, unless an earlier
            ' branch has already matched.
            HingeColorCode = "Primed"

        ElseIf (SashMaterial = "Fiberglass") And (HingeTypeResponse = "Adjustable Hinges") Then

            'Set Color and Key Pkvalue to use for filtering
            HingeColorCode = "FADJ"


        ElseIf (SashMaterial = "Fiberglass") And (HingeTypeResponse = "4"" x 4"" Residential Grade") Then

            'Set Color and Key Pkvalue to use for filtering
            HingeColorCode = "FSTD"


        ElseIf (SashMaterial = "Fiberglass") And (HingeTypeResponse = "4"" x 4"" Ball Bearing") Then

            'Set Color and Key Pkvalue to use for filtering
            HingeColorCode = "F4BB"


        ElseIf (SashMaterial = "Fiberglass") And (HingeTypeResponse = "4"" x 4"" Ball Bearing Square Corner Commercial Grd") Then

            'Set Color and Key Pkvalue to use for filtering
            HingeColorCode = "BB4"


        ElseIf (SashMaterial = "Fiberglass") And (HingeTypeResponse = "4-1/2"" x 4-1/2"" Ball Bearing") Then

            'Set Color and Key Pkvalue to use for filtering
            HingeColorCode = "BB"

        ElseIf (SashMaterial = "Fiberglass") And (HingeTypeResponse = "Spring Hinges") Then

            'Set Color and Key Pkvalue to use for filtering
            HingeColorCode = "FSP"

        ElseIf SashMaterial.Contains("Steel") And (HingeTypeResponse = "4"" x 4"" Ball Bearing" Or HingeTypeResponse = "Spring Hinges") Then

            ' A steel sash gets a code only with new K door panels; otherwise the code stays empty
            ' and no lookup runs.
            If IsNewKDoorPanels Then
                'Set Color and Key Pkvalue to use for filtering
                HingeColorCode = "ST4BB"

            End If

        End If

        ' These two overrides run after the chain, so they replace whatever code it chose; a unit
        ' that is both Vivante and 4500 ends with "4500".
        If IsVivante Then
            HingeColorCode = "ARI"
        End If

        If Is4500 Then
            HingeColorCode = "4500"
        End If


        ' HideAllAnswers runs first, so after the loop only answers whose lookup returned exactly
        ' "True" are visible; any other return value leaves the answer hidden.
        If Not HingeColorCode = "" And Not HingeColor Is Nothing Then
            HingeColor.HideAllAnswers()

            ' Each answer is looked up by the chosen code plus its own BackendName under the fixed
            ' key "125".
            For Each MyHingeColorAnswer In HingeColor.Answers

                'Look up visibility the answer.
                CurrentHingeColor = PK_LookupAttribute(SourceWindow, "125", HingeColorCode, MyHingeColorAnswer.BackendName, "-")

                If CurrentHingeColor = "True" Then
                    MyHingeColorAnswer.Visible = True

                    ' Help images are set only for a steel sash with 4" x 4" ball bearing hinges,
                    ' and only on visible answers among these seven names; every other answer
                    ' keeps its existing image.
                    If SashMaterial.Contains("Steel") And HingeTypeResponse = "4"" x 4"" Ball Bearing" Then

                        If MyHingeColorAnswer.BackendName = "Antique Brass" Then
                            MyHingeColorAnswer.HelpImage = "QA\K-Door Styles\antiquebrass.jpg"
                        ElseIf MyHingeColorAnswer.BackendName = "Antique Nickel" Then
                            MyHingeColorAnswer.HelpImage = "QA\K-Door Styles\antiquenickel.jpg"
                        ElseIf MyHingeColorAnswer.BackendName = "Bright Brass" Then
                            MyHingeColorAnswer.HelpImage = "QA\K-Door Styles\brightbrass.jpg"
                        ElseIf MyHingeColorAnswer.BackendName = "Colonial Bronze" Then
                            MyHingeColorAnswer.HelpImage = "QA\K-Door Styles\colonialbronze.jpg"
                        ElseIf MyHingeColorAnswer.BackendName = "Dull Chrome" Then
                            MyHingeColorAnswer.HelpImage = "QA\K-Door Styles\dullchrome.jpg"
                        ElseIf MyHingeColorAnswer.BackendName = "Satin Brass" Then
                            MyHingeColorAnswer.HelpImage = "QA\K-Door Styles\satinbrass.jpg"
                        ElseIf MyHingeColorAnswer.BackendName = "Satin Nickel" Then
                            MyHingeColorAnswer.HelpImage = "QA\K-Door Styles\satinnickel.jpg"

                        End If

                    End If

                End If

            Next

        End If

        'Rule to override Primed hinge color on new construction  - Complete Unit
        If Not HingeColor.CurrentAnswer Is Nothing And Not IsInteriorDoor And Not SashMaterial = "Fiberglass" Then
            ' Answers are compared by reference with the question's own entries, and each AndAlso
            ' guards against a missing entry; a current answer of either square-corner
            ' construction becomes Primed when that answer exists.
            If ((Not HingeColor.Answers("Square Corner Construction") Is Nothing) AndAlso _
                   (HingeColor.CurrentAnswer Is HingeColor.Answers("Square Corner Construction"))) Or _
               ((Not HingeColor.Answers("4-1/2"" Square Corner Construction") Is Nothing) AndAlso _
                   (HingeColor.CurrentAnswer Is HingeColor.Answers("4-1/2"" Square Corner Construction"))) Then
                ' If there is no Primed answer, the construction answer stays selected.
                If Not HingeColor.Answers("Primed") Is Nothing Then
                    HingeColor.CurrentAnswer = HingeColor.Answers("Primed")
                End If
            End If

        End If

        'Rule to override Primed hinge color on new construction  - Sash Only
        If (HingeTypeResponse = "Adjustable Hinges") Then

            ' The empty branch is a null guard: with no current answer nothing is remapped.
            If HingeColor.CurrentAnswer Is Nothing Then

            ElseIf HingeColor.CurrentAnswerBackendName = "Brushed Chrome" Then

                ' Brushed Chrome is moved to its PVD variant only when that answer exists,
                ' whatever its visibility.
                If HingeColor.Answers("Brushed Chrome - PVD") Is Nothing Then

                Else

                    HingeColor.CurrentAnswer = HingeColor.Answers("Brushed Chrome - PVD")

                End If
            End If
        End If


        'Rule to override Silver hinge color on new construction  - Sash Only
        If (HingeTypeResponse = "Adjustable Hinges") Then

            If HingeColor.CurrentAnswer Is Nothing Then

            ElseIf HingeColor.CurrentAnswerBackendName = "Silver" Then

                If HingeColor.Answers("Silver") Is Nothing Then

                Else

                    HingeColor.CurrentAnswer = HingeColor.Answers("Silver")

                End If
            End If
        End If


        'Rule to override Solid Brass hinge color to Yellow Zinc on Spring Hinge
        If (HingeTypeResponse = "Spring Hinges") Then

            ' For spring hinges a Solid Brass selection becomes Yellow Zinc when that answer
            ' exists.
            If HingeColor.CurrentAnswer Is Nothing Then

            ElseIf HingeColor.CurrentAnswerBackendName = "Solid Brass" Then

                If HingeColor.Answers("Yellow Zinc") Is Nothing Then

                Else

                    HingeColor.CurrentAnswer = HingeColor.Answers("Yellow Zinc")

                End If
            End If
        End If

        ' For 4500 units with adjustable hinges, Med Bronze becomes Dark Brown when that answer
        ' exists.
        If Is4500 Then
            'Rule to override Medium Bronze hinge color to Dark Brown on Adjustable Hinge
            If (HingeTypeResponse = "Adjustable Hinges") Then

                If HingeColor.CurrentAnswer Is Nothing Then

                ElseIf HingeColor.CurrentAnswerBackendName = "Med Bronze" Then

                    If HingeColor.Answers("Dark Brown") Is Nothing Then

                    Else

                        HingeColor.CurrentAnswer = HingeColor.Answers("Dark Brown")

                    End If
                End If
            End If

        End If


        ' Every check below can only set the flag to True, except the Teutonic Sash Only check,
        ' which forces it back to False and so must stay last.
        Dim HideHingeColor As Boolean = False
        If Not HingeColor Is Nothing Then
            ' A casement is hidden unless it is inswing or inswing French. Sash Only hides the
            ' question unless the unit is a folding product, a 4500 or an exterior door. The other
            ' listed partial unit types always hide it.
            If (IsLatitude Or IsAllStat Or IsLiftandSlide Or IsMultiSlide Or IsSlidingDoor Or (IsCasement And Not (IsInswingCasement Or IsInswingFrenchCasement))) Then
                HideHingeColor = True
            ElseIf UnitTypeResponse = "Screen Only" Or UnitTypeResponse = "Grille Only" Or UnitTypeResponse = "Combination Only" Or _
                   (UnitTypeResponse = "Sash Only" And Not (IsFoldingProduct Or Is4500 Or IsExteriorDoor)) Or UnitTypeResponse = "Glass Only" Or _
                    UnitTypeResponse = "Astragal Only" Or UnitTypeResponse = "Stationary Astragal Only" Then
                HideHingeColor = True
            End If

            ' Hinge types with no hinges to colour hide the question.
            If HingeTypeResponse = "No Hinges or Prep" Or HingeTypeResponse = "Custom Hinge Prep" Then
                HideHingeColor = True

            End If
            'Added condition for 4500 custom hinges
            If HingeTypeResponse = "Custom Hinges" And UnitTypeResponse <> "Frame Only" Then
                ' Custom hinges hide the question for every unit type except Frame Only.
                HideHingeColor = True

            End If

            ' StartsWith covers any kit response beginning with "No", not just an exact "No".
            If IsFoldingProduct And (StationaryPanelsQuestionResponse = "Yes" Or (IncludeFoldingHardwareKitResponse.StartsWith("No"))) Then
                HideHingeColor = True
            End If

            ' A component-parts order shows the question only for hardware. A folding product also
            ' needs "Hinge" somewhere in the component part answer.
            If IsComponentParts Then
                If Not IsComponentPartHardware Then
                    HideHingeColor = True
                End If
                If IsFoldingProduct And Not CPQuestionAnswer.Contains("Hinge") Then
                    HideHingeColor = True
                End If
            End If

            'Ensure question will hide when Sill Only is selected
            If UnitTypeResponse = "Sill Only" Then
                HideHingeColor = True
            End If


            'Ensure question triggers when Sash Only is selected and product is a Teutonic Entrance Door
            If IsTeutonicEntranceDoor And UnitTypeResponse = "Sash Only" Then
                ' This overrides every earlier reason to hide, including the hinge type checks.
                HideHingeColor = False
            End If

        End If

        ' This runs after the lookup, so it replaces that result and leaves Hinge Prep Only as the
        ' only visible answer; the Frame Only check further down keeps it visible.
        If Not IsVinyl And UnitTypeResponse = "Frame Only" And IsExteriorDoor Then
            HingeColor.HideAllAnswers()
            HingeColor.Answers("Hinge Prep Only").Visible = True

        End If


        ' Hiding also hides every answer, so the validation calls at the end see no visible
        ' answers.
        If HideHingeColor Then
            HingeColor.Visible = False
            HingeColor.HideAllAnswers()
        End If


        ' The remaps below only ever switch to a replacement that exists and is still visible, so
        ' a hidden question or a filtered-out answer is never selected here.
        If QATranslate_IsTranslateAllowed(SourceWindow, 44) Then
            If CC_IsAshleyNorton(SourceWindow) Then
                If HingeTypeResponse = "Adjustable Offset Hinge" Then
                    If HingeColor.CurrentAnswerBackendName = "Oil Rubbed" Then
                        If Not HingeColor.Answers("Rustic Umber") Is Nothing AndAlso HingeColor.Answers("Rustic Umber").Visible Then
                            HingeColor.CurrentAnswer = HingeColor.Answers("Rustic Umber")
                        End If
                    ElseIf HingeColor.CurrentAnswerBackendName = "Satin Nickel" Then
                        If Not HingeColor.Answers("Satin Nickel - PVD") Is Nothing AndAlso HingeColor.Answers("Satin Nickel - PVD").Visible Then
                            HingeColor.CurrentAnswer = HingeColor.Answers("Satin Nickel - PVD")
                        End If

                    End If

                ElseIf HingeTypeResponse = "4-1/2"" x 4-1/2"" Ball Bearing" Then
                    If HingeColor.CurrentAnswerBackendName = "Black Painted" Then
                        If Not HingeColor.Answers("Oil Rubbed") Is Nothing AndAlso HingeColor.Answers("Oil Rubbed").Visible Then
                            HingeColor.CurrentAnswer = HingeColor.Answers("Oil Rubbed")
                        End If
                    ElseIf HingeColor.CurrentAnswerBackendName = "Satin Nickel" Then
                        If Not HingeColor.Answers("Stainless Steel") Is Nothing AndAlso HingeColor.Answers("Stainless Steel").Visible Then
                            HingeColor.CurrentAnswer = HingeColor.Answers("Stainless Steel")
                        End If

                    End If

                ElseIf HingeTypeResponse = "Mortise" Then
                    If HingeColor.CurrentAnswerBackendName = "Black Painted" Or HingeColor.CurrentAnswerBackendName = "Oil Rubbed" Then
                        If Not HingeColor.Answers("Matte Black") Is Nothing AndAlso HingeColor.Answers("Matte Black").Visible Then
                            HingeColor.CurrentAnswer = HingeColor.Answers("Matte Black")
                        End If
                    End If
                End If
                ' AnsweredBy is set whenever both checks pass, even when no remap took place.
                HingeColor.AnsweredBy = AnsweredBy.Rules_Engine
            End If
        End If

        'Hide Hinge Prep Only and No Hinges unless the unit is Frame Only or Sash Only.
        If Not HingeColor Is Nothing Then
            ' This runs after the lookup and the Frame Only rule, so these two answers survive
            ' only for Frame Only or Sash Only units.
            If Not HingeColor.Answers("Hinge Prep Only") Is Nothing Then
                If Not UnitTypeResponse = "Frame Only" And Not UnitTypeResponse = "Sash Only" Then
                    HingeColor.Answers("Hinge Prep Only").Visible = False
                End If
            End If

            If Not HingeColor.Answers("No Hinges") Is Nothing Then
                If Not UnitTypeResponse = "Frame Only" And Not UnitTypeResponse = "Sash Only" Then
                    HingeColor.Answers("No Hinges").Visible = False
                End If
            End If
        End If

        'Added Rule for CGI Dialog - Set Hinge Color to Brushed Chrome.
        'This answer is chosen because the passthru color for Brushed Chrome/PVD is Stainless Steel.
        If Not HingeColor Is Nothing Then
            ' This runs after every other rule and sets the answer by name, so it takes precedence
            ' over all of them.
            If CC_IsCGImyQ(SourceWindow) Then
                HingeColor.SetCurrentAnswer("Brushed Chrome")
                HingeColor.AnsweredBy = AnsweredBy.Rules_Engine
            End If
        End If
        ' Validation runs last, after every visibility change and remap above, so it sees the
        ' final state.
        ValidateInternalAnswers(SourceWindow, HingeColor, ColorsAllowed)
        ValidateCurrentQuestion(HingeColor, SourceWindow)
    End Sub

    ''' <summary>
    ''' Only non-vinyl exterior doors change here; for any other unit both lists stay empty when
    ''' they are passed to the shared validation. AnswerList names the answers to keep, and
    ''' DependentAnswerList names those that have dependent questions.
    ''' </summary>
    Private Sub Filter_ApplyHinges(ByVal SourceWindow As WeltaRia.Window, ByRef ApplyHinges As WeltaRia.Question)
        If ApplyHinges Is Nothing Then Exit Sub

        Dim IsComponentBackOrder As Boolean = CC_IsAuthComponentBackOrder(SourceWindow)

        Dim IsExteriorDoor As Boolean = CC_IsExteriorDoor(SourceWindow)
        Dim IsVinyl As Boolean = CC_IsVinyl(SourceWindow)
        Dim IsLooseSash As Boolean = CC_IsLooseSash(SourceWindow)
        Dim IsCompleteUnit As Boolean = CC_IsCompleteUnit(SourceWindow)
        Dim AnswerList As New List(Of String)
        Dim DependentAnswerList As New List(Of String)

        Dim UnitTypeResponse As String = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Unit Type")
        Dim HingeTypeResponse As String = GetQuestionCurrentBackEndValue(SourceWindow, "Hardware-Accessories", "Hinge Type")
        Dim HingeColorResponse As String = GetQuestionCurrentBackEndValue(SourceWindow, "Hardware-Accessories", "Hinge Color")
        Dim FactoryInstallinAnotherLine As String = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Factory Install Into Another Line")


        ' An empty Hinge Color answer means no hinges are being applied, so neither branch shows
        ' the question.
        If IsExteriorDoor And Not IsVinyl Then

            'Ensure no dependency bug when selecting No Hinges/Prep and Fact Install
            If (UnitTypeResponse = "Complete Unit" Or UnitTypeResponse = "Mull Kit") And Not HingeColorResponse = "" Then

                ' For Complete Unit or Mull Kit, "No" is hidden, leaving "Yes" and "Component
                ' Back-Order" as the listed answers.
                ApplyHinges.Visible = True
                'Determine if answer should be made invisible
                ApplyHinges.Answers.SetVisible(False, "No")

                AnswerList.Add("Yes")
                DependentAnswerList.Add("Yes")
                AnswerList.Add("Component Back-Order")

            ElseIf UnitTypeResponse = "Sash Only" And
                (Not HingeColorResponse = "Hinge Prep Only" And
                    Not HingeColorResponse = "" And
                    Not HingeTypeResponse = "No Hinges or Prep") Then

                ' A Sash Only unit needs a real hinge colour and a hinge type other than No Hinges
                ' or Prep. Factory installation into another line then hides "No"; otherwise "Yes"
                ' is hidden and "No" becomes the default.
                ApplyHinges.Visible = True
                AnswerList.Add("Component Back-Order")
                'Set Answer to No and Dependency to Yes
                If FactoryInstallinAnotherLine = "Yes" Then
                    ' Sometimes, the dependent answer was not filtered out and the BE value was set to Yes even if dependency got hidden/hidden
                    ApplyHinges.Answers.SetVisible(False, "No")
                    AnswerList.Add("Yes")
                    DependentAnswerList.Add("Yes")
                Else
                    'Rule set to default answer no - Material Ship
                    ApplyHinges.Answers.SetVisible(False, "Yes")
                End If

            End If

        End If

        'Clear Hidden Internal Answers
        CSSharedFunctions.ValidateInternalAnswers(SourceWindow, ApplyHinges, AnswerList, DependentAnswerList)

        'Determine if Current Answer  is visible
        ValidateCurrentQuestion(ApplyHinges, Nothing)

    End Sub

    ''' <summary>
    ''' Shows the holder question for Vivante doors on full, mull or sash units. Independently, it
    ''' limits the answers to "None" when the glass width is outside the allowed range.
    ''' </summary>
    Private Sub Filter_OverheadDoorHoldersStopsQuestion(ByVal SourceWindow As WeltaRia.Window, ByRef OverheadDoorHoldersStops As WeltaRia.Question)

        If OverheadDoorHoldersStops Is Nothing Then Exit Sub

        Dim SubUnit As AWindow
        Dim Width As Single = 0
        Dim Height As Single = 0
        Dim IsVivanteDoor As Boolean
        Dim UnitTypeResponse As String

        ' The loop keeps only the last glass subunit's size. With no glass subunits, Width stays 0
        ' and so falls into the "None only" case below.
        For Each SubUnit In SourceWindow.SubUnits.GetByType(SubUnitTypes.Glass)
            Width = SubUnit.Width
            Height = SubUnit.Height
        Next

        IsVivanteDoor = CC_IsVivante(SourceWindow)
        UnitTypeResponse = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Unit Type")

        If IsVivanteDoor And ((UnitTypeResponse = "Complete Unit" Or UnitTypeResponse = "Mull Kit" Or UnitTypeResponse = "Sash Only")) Then

            OverheadDoorHoldersStops.Visible = True
        End If

        ' Example: a width of 19 or 0 leaves only "None"; 20 through 42 leave the answers
        ' unchanged; 42.5 leaves only "None". This check runs whether or not the door is a
        ' Vivante.
        If (Width <= 19) Or (Width > 42) Then
            OverheadDoorHoldersStops.HideAllAnswers()
            OverheadDoorHoldersStops.Answers.SetVisible(True, "None")
        End If

        ValidateCurrentQuestion(OverheadDoorHoldersStops, Nothing)
    End Sub

    ''' <summary>
    ''' Shows the colour question once a holder other than "None" is chosen; it never sets Visible
    ''' to False, so hiding is left to the question's existing state.
    ''' </summary>
    Private Sub Filter_OverheadDoorHoldersStopsColorQuestion(ByVal SourceWindow As WeltaRia.Window, ByRef OverheadDoorHoldersStopsColor As WeltaRia.Question)

        If OverheadDoorHoldersStopsColor Is Nothing Then Exit Sub

        Dim OverheadDoorHoldersStops As String = GetQuestionCurrentBackEndValue(SourceWindow, "Hardware-Accessories", "Overhead Door Holders/ Stops")


        ' An empty answer means the holder question has no answer yet, so it counts as no holder.
        If Not OverheadDoorHoldersStops = "" And Not OverheadDoorHoldersStops = "None" Then
            OverheadDoorHoldersStopsColor.Visible = True
        End If

        ValidateCurrentQuestion(OverheadDoorHoldersStopsColor, Nothing)
    End Sub

End Class
