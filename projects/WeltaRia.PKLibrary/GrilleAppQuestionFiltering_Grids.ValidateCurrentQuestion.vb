' Validates and filters one grille question, then, when a source window is given, may work out a
' dynamic default for it from answers elsewhere in that window. Shared answer validation and
' standard filtering run first. If the answered-by check passes, the question's BackendName picks
' a rule, which may read other questions in the Glass or Unit sections or the grille application.
' Whatever value results, including none, goes to DynamicDefaulting_SetDynamicDefault.
Imports WeltaRia

Partial Public Class GrilleAppQuestionFiltering_Grids
    Inherits VSAPKLibrary

#Region "------------- Common validation and filtering helper functions --------------"
    Private Sub ValidateCurrentQuestion(ByRef oQ As Question, Optional ByVal SourceWindow As Window = Nothing)
        ' A missing question is skipped silently, with no validation, filtering or defaulting.
        If oQ Is Nothing = False Then
            ' The brand check is worked out from this class instance and passed in, so validation
            ' can depend on nomenclature branding.
            QnAHelpers.ValidateCurrentAnswerShared(oQ, IsNomenclatureBrand(Me))
            QnAHelpers.ApplyStandardFiltering(oQ, Nothing)
            ' SourceWindow is optional; without it only validation and filtering happen, because
            ' every defaulting rule reads other answers from that window.
            If SourceWindow Is Nothing = False Then
                If DynamicDefaulting_IsAnsweredByValid(oQ, SourceWindow) Then
                    ' Starts empty so that cases which match nothing, or which are not allowed to
                    ' default, still pass a defined string to the setter at the end.
                    Dim sDynDefaultValue As String = ""
                    Dim sGlassSpacer As String
                    Dim bVistaLuxe As Boolean
                    Dim bPerformanceDividedLiteConfig As Boolean
                    Dim sGrilleProfile As String
                    Dim sModel As String
                    Select Case oQ.BackendName
                        Case "Internal Spacers"
                            ' Only this case passes 141 instead of 0 to the allowed-check.
                            If DynamicDefaulting_IsDynamicDefaultingAllowed(oQ, SourceWindow, 141) Then
                                sGlassSpacer = GetQuestionCurrentBackEndValue(SourceWindow, "Glass", "Glass Spacer", True, "")
                                'filter the internal spacers based on glass
                                Select Case sGlassSpacer
                                    ' Champagne and Mill Finish spacers both map to Champagne,
                                    ' e.g. glass spacer "Mill Finish" gives an internal spacer
                                    ' default of "Champagne".
                                    Case "Champagne"
                                        sDynDefaultValue = "Champagne"
                                    Case "Mill Finish"
                                        sDynDefaultValue = "Champagne"
                                    Case "Bronze"
                                        sDynDefaultValue = "Bronze"
                                    Case "Black"
                                        sDynDefaultValue = "Black"
                                    ' Any other spacer, including Silver or an unanswered one,
                                    ' falls back to the Q&A default values.
                                    Case Else 'case "Silver"
                                        sDynDefaultValue = "Use Q&A Default Values"
                                End Select
                            End If
                        Case "Bar Profile - Interior"
                            If DynamicDefaulting_IsDynamicDefaultingAllowed(oQ, SourceWindow, 0) Then
                                sGrilleProfile = GetQuestionCurrentBackEndValue(SourceWindow, "Glass", "Glazing Bead", True, "")
                                ' Defaulting applies only to the Performance Divided Lites grille
                                ' application; for any other, the value stays empty.
                                bPerformanceDividedLiteConfig = GetGrilleAppBackEndValue(SourceWindow) = "Performance Divided Lites"
                                bVistaLuxe = CC_IsVistaLuxe(SourceWindow)
                                If bPerformanceDividedLiteConfig Then
                                    ' Select Case True takes the first true branch, so VistaLuxe
                                    ' wins over the glazing bead. For example, VistaLuxe with an
                                    ' Ovolo bead still gives "Square (S4S)".
                                    Select Case True
                                        Case bVistaLuxe
                                            sDynDefaultValue = "Square (S4S)"
                                        ' The Impact and Secure Glazed bead variants collapse onto
                                        ' their base profile name.
                                        Case sGrilleProfile = "Ovolo", _
                                                sGrilleProfile = "Impact - Ovolo", _
                                                sGrilleProfile = "Secure Glazed - Ovolo"
                                            sDynDefaultValue = "Ovolo"
                                        Case sGrilleProfile = "Beveled", _
                                                sGrilleProfile = "Impact - Beveled", _
                                                sGrilleProfile = "Secure Glazed - Beveled"
                                            sDynDefaultValue = "Beveled"
                                        Case sGrilleProfile = "Square (S4S)", _
                                                sGrilleProfile = "Impact - Square (S4S)", _
                                                sGrilleProfile = "Secure Glazed - Square (S4S)"
                                            sDynDefaultValue = "Square (S4S)"
                                        Case Else
                                            sDynDefaultValue = "Use Q&A Default Values"
                                    End Select
                                End If
                            End If
                        Case "Bar Profile - Exterior"
                            If DynamicDefaulting_IsDynamicDefaultingAllowed(oQ, SourceWindow, 0) Then
                                ' The exterior profile comes from the unit's panel sticking, not
                                ' from the glass glazing bead used for the interior profile.
                                sGrilleProfile = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Panel Sticking", True, "")
                                bPerformanceDividedLiteConfig = GetGrilleAppBackEndValue(SourceWindow) = "Performance Divided Lites"
                                If bPerformanceDividedLiteConfig Then
                                    ' Unlike the interior rule, there is no Case Else, so an
                                    ' unmatched sticking leaves the value empty.
                                    Select Case sGrilleProfile
                                        Case "Beveled Sticking"
                                            sDynDefaultValue = "Beveled"
                                        Case "Ovolo Sticking"
                                            sDynDefaultValue = "Ovolo"
                                        Case "Square Sticking"
                                            sDynDefaultValue = "Square (S4S)"
                                    End Select
                                End If
                            End If
                        Case "Custom Bar Size List Add-on"
                            If DynamicDefaulting_IsDynamicDefaultingAllowed(oQ, SourceWindow, 0) Then
                                ' Add-on prices default to a currency-formatted zero string, and
                                ' the lead-time cases below default to "0" days.
                                sDynDefaultValue = "$0.00"
                            End If
                        Case "Custom Bar Profile - Interior List Add-On"
                            If DynamicDefaulting_IsDynamicDefaultingAllowed(oQ, SourceWindow, 0) Then
                                sDynDefaultValue = "$0.00"
                            End If
                        Case "Custom Bar Size Leadtime"
                            If DynamicDefaulting_IsDynamicDefaultingAllowed(oQ, SourceWindow, 0) Then
                                sDynDefaultValue = "0"
                            End If
                        Case "Custom Bar Profile - Int Quote Lead Time(Days)"
                            If DynamicDefaulting_IsDynamicDefaultingAllowed(oQ, SourceWindow, 0) Then
                                sDynDefaultValue = "0"
                            End If
                        Case "Bar Size"
                            If DynamicDefaulting_IsDynamicDefaultingAllowed(oQ, SourceWindow, 0) Then
                                sModel = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Model", True, "")
                                ' Only the Craftsman model is given a bar size; for other models
                                ' the value stays empty.
                                If sModel = "Craftsman" Then
                                    'otherwise the default that was set for the product was set to 7/8 which is not what we want
                                    sDynDefaultValue = "1 1/8"""
                                End If
                            End If
                    End Select
                    ' Runs for every question that passes the answered-by check, even when
                    ' BackendName matched none of the cases above.
                    DynamicDefaulting_SetDynamicDefault(oQ, sDynDefaultValue)
                End If
            End If
        End If
    End Sub

#End Region

End Class
