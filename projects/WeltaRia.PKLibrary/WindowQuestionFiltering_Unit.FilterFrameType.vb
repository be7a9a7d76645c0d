' Narrows the visible answers of a frame-type question for one window. The method reads the
' window's product flags through the CC_ checks and five "Unit" answers. From these it decides
' whether the triple-glazed flag may stand. It then picks one set name from the series, model and
' unit type, and shows only the answers that attribute table "120" marks "True" for that set. When
' no transom-style case applies, it hides the whole question. Validation always runs last, over
' the final visibility and the hiding list.
Imports System
Imports System.Collections.Generic
Imports WeltaRia
Imports WeltaRia.Exceptions
Imports TormeVex

Partial Public Class WindowQuestionFiltering_Unit
    Inherits VSAPKLibrary

    ''' <summary>
    ''' FrameType may be Nothing, and then nothing runs at all, not even the validation at the end.
    ''' </summary>
    Private Sub FilterFrameType(ByVal SourceWindow As AWindow, ByVal strSeries As String, ByRef FrameType As Question)
        If FrameType Is Nothing Then Exit Sub

        Dim hasCasementTransom As Boolean, hasCasementTransomPicture As Boolean,
            hasCasementBay As Boolean, hasSingleTransom As Boolean, hasStudio As Boolean, hasSwingDoorTransom As Boolean,
            hasSlidingDoorTransom As Boolean, hasTiltTurnTransom As Boolean, hasTiltTurnPicture As Boolean, hasBay As Boolean,
            hasStormDoor As Boolean, hasTransom As Boolean, hasDoor As Boolean, hasUltraSeries As Boolean,
            hasLatitudeSeries As Boolean, hasKlearVueSeries As Boolean, hasVistaLuxeSeries As Boolean, hasPhase2 As Boolean,
            isRectangle As Boolean, hasSpringScreenKit As Boolean, hasComponentPartsBead As Boolean,
            isFieldService As Boolean

        ' Collects backend names of answers to hide, which ValidateInternalAnswers receives at the
        ' end; the only name ever added here is "Direct Set".
        Dim hidingList As New List(Of String)

        hasCasementTransom = CC_IsCasementAwningTransom(SourceWindow)
        hasCasementTransomPicture = CC_IsCasementTransomPicture(SourceWindow)
        hasCasementBay = CC_IsCasementBay(SourceWindow)
        hasSingleTransom = CC_IsDoubleSingleHungTransom(SourceWindow)
        hasStudio = CC_IsDoubleSingleHungStudio(SourceWindow)
        hasSwingDoorTransom = CC_IsSwingingDoorTransom(SourceWindow)
        hasSlidingDoorTransom = CC_IsSlidingDoorTransom(SourceWindow)
        hasTiltTurnTransom = CC_IsTiltTurnTransom(SourceWindow)
        hasTiltTurnPicture = CC_IsTiltTurnPicture(SourceWindow)
        hasBay = CC_IsBay(SourceWindow)
        hasStormDoor = CC_IsExteriorDoor(SourceWindow)
        ' hasTransom comes from CC_IsTripleGlazed, not from a transom check. It is forced False
        ' below unless isTransomAllowed holds, and while True it blocks Set1 and Set3 for casement
        ' transoms and Set1 for Sterling single transoms.
        hasTransom = CC_IsTripleGlazed(SourceWindow)
        hasDoor = CC_IsDoor(SourceWindow)
        hasUltraSeries = CC_IsUltra(SourceWindow)
        hasLatitudeSeries = CC_IsLatitude(SourceWindow)
        hasKlearVueSeries = CC_IsKlearVue(SourceWindow)
        hasVistaLuxeSeries = CC_IsVistaLuxe(SourceWindow)
        hasPhase2 = CC_IsPhase2(SourceWindow)
        isRectangle = CC_IsRectangle(SourceWindow)
        hasSpringScreenKit = CC_IsSpringScreenConversionKit(SourceWindow)
        hasComponentPartsBead = CC_IsComponentPartsGlazingBead(SourceWindow)
        isFieldService = CC_IsFieldService(SourceWindow)

        Dim hinging As String = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Hinging", True, "")
        Dim unitPack As String = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Unit Package", True, "")
        Dim model As String = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Model", True, "")
        Dim unitType As String = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Unit Type", True, "")
        Dim PanelThickness As String = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Panel Thickness", True, "")

        ' This answer should only show if the
        ' specific details are met. tfs825
        Dim isTransomAllowed As Boolean = False
        ' The three tests below can each set the flag on their own. Model tests use case-sensitive
        ' substring matching, so any model containing "Majesta" qualifies.
        If model.Contains("Majesta") _
            Or model.Contains("EP Crank Out") _
            Or model.Contains("XL Crank Out") _
                Or (model.Contains("Sterling") And hasUltraSeries And Not hasStudio And Not hasBay) _
                    Then
            isTransomAllowed = True
        End If
        If hasStormDoor And PanelThickness = "2 1/4""" And hasPhase2 Then
            isTransomAllowed = True
        End If
        If hasLatitudeSeries And Not hasDoor And Not hasSlidingDoorTransom And Not hasSwingDoorTransom And Not hasKlearVueSeries And hasPhase2 Then
            isTransomAllowed = True
        End If
        ' This unit-type test runs after the others and can override them. For example, a
        ' "Majesta" model with unit type "Frame Only" is first allowed and then disallowed here,
        ' as is an empty unit type.
        If unitType <> "Complete Unit" And unitType <> "Mull Kit" And unitType <> "Sash Only" _
            And unitType <> "Glass Only" Then
            isTransomAllowed = False
        End If

        If isTransomAllowed = False Then
            hasTransom = False
        End If

        ' In VB, And binds tighter than Or, so this reads as (any transom flag and the series is
        ' not Latitude, Windquest or Forgent) or (a Latitude storm door with "SDLT" hinging). Or
        ' and And do not short-circuit, so every operand is evaluated.
        If (hasCasementTransom Or hasCasementTransomPicture Or hasSingleTransom Or hasSwingDoorTransom Or hasSlidingDoorTransom Or hasCasementBay Or hasTiltTurnTransom Or hasTiltTurnPicture) _
            And Not (strSeries = "Latitude Series" Or strSeries = "Windquest Series" Or strSeries = "Forgent Series") _
            Or (strSeries = "Latitude Series" And hasStormDoor And hinging = "SDLT") Then
            ' An empty set name means no choice was made, and the answers' visibility is then left
            ' as it was.
            Dim strSetFrameType As String = ""

            ' The first matching flag in this chain wins, so a window with several flags takes the
            ' earliest branch.
            If hasCasementTransom Then
                ' Example: a Classic Series casement without a radius head, model "Crank Out",
                ' unit type "Complete Unit", no listed package and hasTransom False gives "Set1".
                If strSeries <> "Ultra Series" And Not (strSeries = "Classic Series" And CC_IsRadiusHead(SourceWindow)) And Not model.Contains("Push") And unitType <> "Sash Only" _
                        And unitPack <> "Mountain Air Package" And unitPack <> "Improved Energy Package" _
                        And Not hasTransom Then
                    strSetFrameType = "Set1"
                ElseIf strSeries = "Ultra Series" And SourceWindow.ProductConfiguration = ProductConfigurations.SingleUnit _
                        And Not CC_IsOtherShape(SourceWindow) Then
                    strSetFrameType = "Beveled Direct Set"
                ElseIf Not model.Contains("Push") And Not (model.Contains("EP") Or model.Contains("XL")) And unitType <> "Sash Only" _
                        And strSeries <> "Classic Series" And unitPack <> "Mountain Air Package" And unitPack <> "Improved Energy Package" _
                        And Not hasTransom Then
                    strSetFrameType = "Set3"
                ElseIf (model.Contains("EP") Or model.Contains("XL")) And unitType <> "Sash Only" Then
                    strSetFrameType = "Set4"
                Else
                    strSetFrameType = "Sash Set"
                End If
            ElseIf hasCasementTransomPicture Or hasTiltTurnPicture Or hasCasementBay Then
                strSetFrameType = "Sash Set"
            ElseIf hasSingleTransom Then
                If Not model.Contains("Magnum") And Not model.Contains("Majesta") And Not model.Contains("Old World") _
                                            And Not (model.Contains("Sterling") And hasTransom) And unitType <> "Sash Only" Then
                    strSetFrameType = "Set1"
                Else
                    strSetFrameType = "Sash Set"
                End If
            ElseIf hasSwingDoorTransom Then
                ' CC_RunTransomProfiles picks between two decision tables. Both put VistaLuxe with
                ' a non-Other shape first as "Direct Set".
                If Not CC_RunTransomProfiles(SourceWindow) Then
                    If hasVistaLuxeSeries And hasSwingDoorTransom And SourceWindow.Shape <> WindowTypes.Other Then
                        strSetFrameType = "Direct Set"
                    ElseIf strSeries <> "Classic Series" And unitType <> "Sash Only" Then
                        strSetFrameType = "Set1"
                    Else
                        strSetFrameType = "Sash Set"
                    End If
                Else
                    If hasVistaLuxeSeries And hasSwingDoorTransom And SourceWindow.Shape <> WindowTypes.Other Then
                        strSetFrameType = "Direct Set"
                    ElseIf hasVistaLuxeSeries And hasSwingDoorTransom And (unitType = "Frame Only" Or unitType = "Sash Only") Then
                        strSetFrameType = "Sash Set"
                    ElseIf model = "Match Inswing Door Profile" Or model = "Match Outswing Door Profile" Then
                        strSetFrameType = "Sash Set"
                    ElseIf strSeries = "Ultra Series" And model = "Complementary Forgent - Wood" Then
                        strSetFrameType = "Beveled Direct Set"
                    ElseIf strSeries = "Ultra Series" And model.Contains("Crank Out") Then
                        strSetFrameType = "Set3"
                    ElseIf Not model.Contains("Push Out") And unitType <> "Sash Only" Then
                        strSetFrameType = "Set1"
                    Else
                        strSetFrameType = "Sash Set"
                    End If
                End If
            ElseIf hasSlidingDoorTransom Then
                ' Classic Series or "Sash Only" sliding door transoms use the simpler table
                ' further down, which yields only "Sash Set" or "Set1".
                If strSeries <> "Classic Series" And unitType <> "Sash Only" Then
                    If (Not CC_RunTransomProfiles(SourceWindow)) Then
                        strSetFrameType = "Set1"
                    Else
                        If model = "Match Sliding Door Profile" Then
                            strSetFrameType = "Sash Set"
                        ElseIf strSeries = "VistaLuxe Collection" And model = "Match Crank Out Profile" Then
                            strSetFrameType = "Beveled Direct Set"
                        ElseIf strSeries = "Ultra Series" And model = "Complementary Forgent - Wood" Then
                            strSetFrameType = "Beveled Direct Set"
                        ElseIf strSeries = "Teutonic Series" Then
                            strSetFrameType = "Direct Set"
                        ElseIf strSeries = "Ultra Series" And Not model.Contains("Push Out") Then
                            strSetFrameType = "Set3"
                        ElseIf Not model.Contains("Push Out") Then
                            strSetFrameType = "Set1"
                        Else
                            strSetFrameType = "Sash Set"
                        End If
                    End If
                Else
                    If (Not CC_RunTransomProfiles(SourceWindow)) Then
                        strSetFrameType = "Sash Set"
                    Else
                        If model = "Match Sliding Door Profile" Then
                            strSetFrameType = "Sash Set"
                        Else
                            strSetFrameType = "Set1"
                        End If
                    End If
                End If
            ElseIf hasStormDoor Then
                ' Reached only when no earlier flag matched. A Latitude storm door with "SDLT"
                ' hinging and no other transom flag lands here.
                If unitType <> "Sash Only" Then
                    strSetFrameType = "Set1"
                Else
                    strSetFrameType = "Sash Set"
                End If
            ElseIf hasTiltTurnTransom Then
                If unitType <> "Sash Only" Then
                    strSetFrameType = "Set1"
                Else
                    strSetFrameType = "Sash Set"
                End If
                ' A non-rectangular tilt-turn transom gets "Direct Set" even when the unit type is
                ' "Sash Only".
                If Not isRectangle Then
                    strSetFrameType = "Direct Set"
                End If
            End If

            ' Both overrides run after the branch chain, so they replace any set chosen above,
            ' including an empty one.
            If hasSpringScreenKit Then
                strSetFrameType = "Sash Set"
            End If

            ' TFS3369
            If hasCasementTransom And hasComponentPartsBead Then
                strSetFrameType = "Sash Set"
            End If

            ' All answers are hidden first, then each is shown only if the lookup returns "True".
            ' An answer without a "True" entry stays hidden, whatever the "-" default turns out to
            ' be.
            If strSetFrameType <> "" Then
                ' Make sure that the allowed config is visible
                FrameType.HideAllAnswers()
                For Each ansCurrentAnswer As Answer In FrameType.Answers
                    Dim strIsVisible As String = PK_LookupAttribute(SourceWindow, "120", strSetFrameType, ansCurrentAnswer.BackendName, "-")
                    If strIsVisible = "True" Then
                        ansCurrentAnswer.Visible = True
                    End If
                Next
            End If

            ' For "Set3" on complete units or mull kits outside field service, "Direct Set" is
            ' queued for hiding even if the lookup just made it visible.
            If strSetFrameType = "Set3" And (unitType = "Complete Unit" Or unitType = "Mull Kit") And Not (isFieldService) Then
                hidingList.Add("Direct Set")
            End If
        ElseIf FrameType.Visible Then
            ' Only the question is hidden here. Its answers keep their previous visibility.
            FrameType.Visible = False
        End If


        ' This runs on every path, even when the question was hidden. The check for Nothing covers
        ' a question with no "Beveled Direct Set" answer.
        If FrameType.Answers.Item("Beveled Direct Set") IsNot Nothing AndAlso CC_Is2007Catalog(SourceWindow) Then
            FrameType.Answers.Item("Beveled Direct Set").Visible = False
        End If


        ' Validation must come after all visibility changes so that it sees the final answer set
        ' and the hiding list.
        ValidateInternalAnswers(SourceWindow, FrameType, hidingList)
        ValidateCurrentQuestion(FrameType, Nothing)
    End Sub


End Class
