' Decides which glass questions and answers a window shows. Each Filter method reads the current
' values of other questions, changes visibility, locks or answers, and then calls
' ValidateCurrentQuestion on the questions it handles. Most methods first climb the ParentWindow
' chain to the top window. They read configuration-wide answers such as Glass and Performance from
' that top window, and per-window answers such as Glass Type from the window passed in. In
' non-Debug builds each body runs inside a Try that discards any exception, so a failure leaves
' visibility partly updated and skips validation.
Imports System.Data.SqlClient
Imports System.Math
Imports WeltaRia
Imports TormeVex
Imports ZALDETIA.PKCommonFunctions.CommonFunctions

Partial Public Class WindowQuestionFiltering_Glass
    Inherits VSAPKLibrary

#Region "Glass"

    ''' <summary>
    ''' Picks a laminate-type key from glass configuration, program and glass type. It then shows
    ''' only the Laminate Color answers whose attribute lookup under that key returns "True", plus
    ''' forced tint answers, and finally removes the tints for large windows or the Neat+ coating.
    ''' </summary>
    Private Sub FilterLaminateColor(ByVal SourceWindow As AWindow, ByRef LaminateColor As Question)
#If Not Debug Then
        Try
#End If
        ' A missing question ends the method before ValidateCurrentQuestion runs.
        If IsNothing(LaminateColor) Then Exit Sub
        'find highest level window first
        Dim pHighestLevelWindow As Window = SourceWindow
        ' Walks up to the root window. Performance, Glass and the coating answer are read there,
        ' while Glass Type comes from SourceWindow itself, so a child window can carry its own
        ' glass type under a shared configuration.
        Do While pHighestLevelWindow.ParentWindow IsNot Nothing
            pHighestLevelWindow = pHighestLevelWindow.ParentWindow
        Loop
        Dim pProgramBE As String = GetQuestionCurrentBackEndValue(pHighestLevelWindow, "Performance", "Performance")
        Dim GlassConfigurationBE As String = GetQuestionCurrentBackEndValue(pHighestLevelWindow, "Glass", "Glass")
        Dim NeatPlusCoating As String = GetQuestionCurrentBackEndValue(pHighestLevelWindow, "Glass", "Glass Preserve / Neat+ Coating")
        Dim GlassTypeBE As String = GetQuestionCurrentBackEndValue(SourceWindow, "Glass", "Glass Type")

        
        Dim pIsOnDevServer As Boolean = CC_IsUserOnDevServer(pHighestLevelWindow)
        Dim pIsForgent As Boolean = CC_IsForgent(pHighestLevelWindow)
        Dim pIs4500 As Boolean = CC_Is4500(pHighestLevelWindow)
        Dim pIsFSCSlidingDoor As Boolean = CC_IsFSCSlidingDoor(pHighestLevelWindow)
        Dim pIsFSCSlidingDoorTransom As Boolean = CC_IsFSCSlidingDoorTransom(pHighestLevelWindow)

        ' Any type containing "Lami" qualifies, which already covers the 1/4" Laminated value.
        ' Other glass types leave the question untouched apart from validation.
        If GlassTypeBE = "1/4"" Laminated" Or GlassTypeBE.Contains("Lami") Then
            Dim pLaminateType As String = ""
            ' The 1/4" Laminated type is keyed only by glazing: Single Glazed gives LAMCOLOR2,
            ' anything else gives LAMCOLOR1.
            If GlassConfigurationBE = "Single Glazed" And GlassTypeBE = "1/4"" Laminated" Then
                pLaminateType = "LAMCOLOR2"
            ElseIf GlassConfigurationBE <> "Single Glazed" And GlassTypeBE = "1/4"" Laminated" Then
                pLaminateType = "LAMCOLOR1"
            Else
                Select Case GlassTypeBE
                    Case "Lami5", "Lami6", "Lami7", "Lami8", "Lami11", "Lami12", "Lami13", "Lami30", _
                        "Lami35", "Lami36", "Lami36-TE", "Lami50", "Lami50-TE", "Lami53", "Lami54", "Lami73", _
                        "Lami74", "Lami80", "Lami80-TE"
                        ' For this group the program decides. For example, Lami5 on a program
                        ' containing Hurricane Zone gives LAMCOLOR4, which later also stops Green
                        ' Tint from being forced visible; without those program words it is
                        ' LAMCOLOR2.
                        If pProgramBE.Contains("Impact Missile D") Or pProgramBE.Contains("Hurricane Zone") Then
                            pLaminateType = "LAMCOLOR4"
                        Else
                            pLaminateType = "LAMCOLOR2"
                        End If
                    Case "Lami20", "Lami25", "Lami28", "Lami41", "Lami42", "Lami64", "Lami66", "Lami69", "Lami82", "Lami83"
                        pLaminateType = "LAMCOLOR1"
                    Case "Lami9", "Lami10", "Lami14", "Lami17", "Lami18", "Lami21", "Lami22", "Lami24", "Lami26", "Lami27", _
                         "Lami29-TE", "Lami34", "Lami37", "Lami37-TE", "Lami38-TE", "Lami40", "Lami44", "Lami45", "Lami46", _
                         "Lami46-TE", "Lami47", "Lami48", "Lami58", "Lami60", "Lami61", "Lami63", "Lami65", "Lami67", "Lami68-TE", _
                         "Lami70", "Lami72", "Lami81", "Lami81-TE", "Lami84", "Lami85", "Lami85-TE"
                        pLaminateType = "LAMCOLOR3"
                    ' Lami types not listed fall back to LAMCOLOR1, the same key as the second
                    ' group.
                    Case Else
                        pLaminateType = "LAMCOLOR1"
                End Select
            End If

            LaminateColor.Visible = True
            ' All answers are hidden first so only those approved by the lookup come back; an
            ' answer shows only when the lookup returns exactly the string "True".
            LaminateColor.HideAllAnswers()
            For Each pAnswer As Answer In LaminateColor.Answers
                Dim pValue As String = PK_LookupAttribute(SourceWindow, "98", pLaminateType, pAnswer.BackendName, "-")
                If pValue = "True" Then pAnswer.Visible = True
            Next
            'this must always be visible
            If LaminateColor.Answers("Bronze Tint") IsNot Nothing Then LaminateColor.Answers("Bronze Tint").Visible = True
            If LaminateColor.Answers("Grey Tint") IsNot Nothing Then LaminateColor.Answers("Grey Tint").Visible = True
            ' Green Tint is forced on like Bronze and Grey except under LAMCOLOR4, where only the
            ' lookup can show it.
            If pLaminateType <> "LAMCOLOR4" Then
                If LaminateColor.Answers("Green Tint") IsNot Nothing Then LaminateColor.Answers("Green Tint").Visible = True
            End If

            '---------------------------------------------------------------------------------------------------
            ' If the window is large, only laminate color that needs to be available is Clear 
            ' Also if Neat+ coating is involved
            ' 10/21/2015, added Neat+ clear as well
            '---------------------------------------------------------------------------------------------------
            Dim logical_IsLarge As Boolean = False
            If NeatPlusCoating.Contains("with Neat+ Coating") Then logical_IsLarge = True

            ' Stricter limits apply to non-square shapes. A 93 by 93 non-square window is large
            ' (both sides over 92), while the same size square is not (it needs both over 94). One
            ' side alone makes a window large past 128 for squares or 126 otherwise, so a 130 by
            ' 40 square counts.
            If NeatPlusCoating.Contains("with Neat+ Coating") _
                Or (SourceWindow.Shape = WindowTypes.Square And ((SourceWindow.Width > 94 And SourceWindow.Height > 94) Or SourceWindow.Width > 128 Or SourceWindow.Height > 128)) _
                Or (SourceWindow.Shape <> WindowTypes.Square And ((SourceWindow.Width > 92 And SourceWindow.Height > 92) Or SourceWindow.Width > 126 Or SourceWindow.Height > 126)) Then
                logical_IsLarge = True

            End If

            ' The size or coating rule overrides both the lookup and the forced tints, hiding
            ' Bronze, Grey and Green even if they were set visible above; other answers the lookup
            ' revealed stay visible.
            If logical_IsLarge = True Then
                If LaminateColor.Answers("Bronze Tint") IsNot Nothing Then LaminateColor.Answers("Bronze Tint").Visible = False
                If LaminateColor.Answers("Grey Tint") IsNot Nothing Then LaminateColor.Answers("Grey Tint").Visible = False
                If LaminateColor.Answers("Green Tint") IsNot Nothing Then LaminateColor.Answers("Green Tint").Visible = False
            End If
        End If

        ' Runs for every glass type, so a non-laminated window still has its current answer
        ' checked against whatever visibility the question already had.
        ValidateCurrentQuestion(LaminateColor, SourceWindow)
#If Not Debug Then
        Catch ex As Exception
        End Try
#End If
    End Sub

    ''' <summary>
    ''' For single-glazed laminated glass, shows the low-E coating question and limits its answers
    ''' to None, except for a few types paired with a Clear laminate.
    ''' </summary>
    Private Sub FilterSingleGlazedLowECoating(ByVal SourceWindow As AWindow, ByRef SingleGlazedLowECoating As Question)
#If Not Debug Then
        Try
#End If
        If IsNothing(SingleGlazedLowECoating) Then Exit Sub
        'find highest level window first
        Dim pHighestLevelWindow As Window = SourceWindow
        Do While pHighestLevelWindow.ParentWindow IsNot Nothing
            pHighestLevelWindow = pHighestLevelWindow.ParentWindow
        Loop
        Dim GlassConfigurationBE As String = GetQuestionCurrentBackEndValue(pHighestLevelWindow, "Glass", "Glass")
        Dim GlassType As String = GetQuestionCurrentBackEndValue(SourceWindow, "Glass", "Glass Type")
        Dim LaminateColor As String = GetQuestionCurrentBackEndValue(SourceWindow, "Glass", "Laminate Color / Glass Tint")

        Dim pIsOnDevServer As Boolean = CC_IsUserOnDevServer(pHighestLevelWindow)
        Dim pIsOnTestServer As Boolean = CC_IsUserOnTestServer(pHighestLevelWindow)

        ' Configuration comes from the root window and glass type from SourceWindow. Both must
        ' match, or the question's visibility is left as it was.
        If GlassConfigurationBE = "Single Glazed" AndAlso GlassType.Contains("Lami") Then
            SingleGlazedLowECoating.Visible = True

            Select Case GlassType
                ' These five types keep their full answer list only with a Clear laminate color.
                ' For example, Lami9 with a tinted color, or Lami20 with any color, is reduced to
                ' None.
                Case "Lami9", "Lami10", "Lami14", "Lami17", "Lami18"
                    If LaminateColor <> "Clear" Then
                        SingleGlazedLowECoating.HideAllAnswers()
                        SingleGlazedLowECoating.Answers.SetVisible(True, "None")
                    End If
                Case Else
                    SingleGlazedLowECoating.HideAllAnswers()
                    SingleGlazedLowECoating.Answers.SetVisible(True, "None")
            End Select
        End If

        ValidateCurrentQuestion(SingleGlazedLowECoating, SourceWindow)
#If Not Debug Then
        Catch ex As Exception
        End Try
#End If
    End Sub

    ''' <summary>
    ''' Shows the spandrel type question only when the obscure/opaque answer is exactly "Spandrel
    ''' (Opaque)". It never hides the question, so other values leave the existing visibility.
    ''' </summary>
    Private Sub FilterSpandrelType(ByVal SourceWindow As AWindow, ByRef SpandrelType As Question)
#If Not Debug Then
        Try
#End If
        If IsNothing(SpandrelType) Then Exit Sub
        'find highest level window first
        Dim pHighestLevelWindow As Window = SourceWindow
        Do While pHighestLevelWindow.ParentWindow IsNot Nothing
            pHighestLevelWindow = pHighestLevelWindow.ParentWindow
        Loop

        ' Read from SourceWindow rather than the root window, so each window decides on its own.
        Dim obscure_opaque As String = GetQuestionCurrentBackEndValue(SourceWindow, "Glass", "Obscure / Opaque Glass")

        If obscure_opaque = "Spandrel (Opaque)" Then
            SpandrelType.Visible = True
        End If

        ValidateCurrentQuestion(SpandrelType, SourceWindow)
#If Not Debug Then
        Catch ex As Exception
        End Try
#End If
    End Sub

    ''' <summary>
    ''' Does no filtering of its own: it only validates the four custom laminate color questions,
    ''' and one missing question skips validation of all four.
    ''' </summary>
    Private Sub FilterCustomLaminateColorGlassTint(ByRef SourceWindow As AWindow, ByRef CustomLaminateColorGlassTint As Question, ByRef CustomLaminateColorGlassTintApproval As Question, ByRef CustomLaminateColorGlassTintApprovedBy As Question, ByRef CustomLaminateColorGlassTintApprovedByNotes As Question)
#If Not Debug Then
        Try
#End If
        If IsNothing(CustomLaminateColorGlassTint) Then Exit Sub
        If IsNothing(CustomLaminateColorGlassTintApproval) Then Exit Sub
        If IsNothing(CustomLaminateColorGlassTintApprovedBy) Then Exit Sub
        If IsNothing(CustomLaminateColorGlassTintApprovedByNotes) Then Exit Sub
        ValidateCurrentQuestion(CustomLaminateColorGlassTint)
        ValidateCurrentQuestion(CustomLaminateColorGlassTintApproval)
        ValidateCurrentQuestion(CustomLaminateColorGlassTintApprovedBy)
        ValidateCurrentQuestion(CustomLaminateColorGlassTintApprovedByNotes)
#If Not Debug Then
        Catch ex As Exception
        End Try
#End If
    End Sub

    ''' <summary>
    ''' Shows the custom-glass approval and vendor questions for Art glass or a Custom pattern.
    ''' Internal users can approve, while other users only see a locked record of an approval.
    ''' </summary>
    Private Sub FilterCustomGlass(ByRef SourceWindow As AWindow, ByRef CustomPattern As Question, ByRef ArtGlass As Question, ByRef ArtGlassCaming As Question, ByRef CustomGlassPatternApproval As Question, ByRef CustomGlassPatternApprovedBy As Question, ByRef CustomGlassPatternApprovedByNotes As Question, ByRef CustomGlassPatternWeight As Question, ByRef MilenixVendor As Question, ByRef VendorQuote As Question, ByRef MilenixCost As Question, ByRef MilenixList As Question, ByRef MilenixShipCost As Question, ByRef QuoteLeadTime As Question)
#If Not Debug Then
        Try
#End If
        ' Every question must exist; any missing one ends the method before any visibility or
        ' validation change.
        If IsNothing(CustomPattern) Then Exit Sub
        If IsNothing(ArtGlass) Then Exit Sub
        If IsNothing(ArtGlassCaming) Then Exit Sub
        If IsNothing(CustomGlassPatternApproval) Then Exit Sub
        If IsNothing(CustomGlassPatternApprovedBy) Then Exit Sub
        If IsNothing(CustomGlassPatternApprovedByNotes) Then Exit Sub
        If IsNothing(CustomGlassPatternWeight) Then Exit Sub
        If IsNothing(MilenixVendor) Then Exit Sub
        If IsNothing(VendorQuote) Then Exit Sub
        If IsNothing(MilenixCost) Then Exit Sub
        If IsNothing(MilenixList) Then Exit Sub
        If IsNothing(MilenixShipCost) Then Exit Sub
        If IsNothing(QuoteLeadTime) Then Exit Sub
        Dim HighestLevelWindow As Window = SourceWindow
        Do While HighestLevelWindow.ParentWindow IsNot Nothing
            HighestLevelWindow = HighestLevelWindow.ParentWindow
        Loop

        Dim pGlassType As String = GetQuestionCurrentBackEndValue(SourceWindow, "Glass", "Glass Type")
        Dim pGlassPattern As String = GetQuestionCurrentBackEndValue(SourceWindow, "Glass", "Glass Pattern")

        ' When both conditions hold, the branch at the end shows only the Art questions, not
        ' CustomPattern.
        If pGlassType = "Art" Or pGlassPattern = "Custom" Then
            ' The approval question itself is shown only when CC_IsInternal returns True.
            If CC_IsInternal(SourceWindow) Then
                CustomGlassPatternApproval.Visible = True
                Dim pCustomGlassPatternApprovalBE As String = GetQuestionCurrentBackEndValue(SourceWindow, "Glass", "Custom Glass Pattern Approval")
                If CustomGlassPatternApprovedBy IsNot Nothing Then
                    Dim pCustomGlassPatternApprovedByCV As String = CustomGlassPatternApprovedBy.CurrentStringValue
                    If pCustomGlassPatternApprovalBE = "Yes" Then
                        CustomGlassPatternApprovedBy.Visible = True
                        CustomGlassPatternApprovedBy.Locked = True
                        CustomGlassPatternApprovedBy.CommonLocked = CommonLock.SystemLocked
                        ' The approver stamp is filled from CustomString only when blank, so later
                        ' passes keep the first stamp instead of overwriting it.
                        If pCustomGlassPatternApprovedByCV = "" Then CustomGlassPatternApprovedBy.CurrentStringValue = CustomString("ReturnUserTimeStamp", HighestLevelWindow.ParentCommon, HighestLevelWindow)
                        CustomGlassPatternApprovedByNotes.Visible = True
                        CustomGlassPatternApprovedByNotes.Locked = False
                        CustomGlassPatternApprovedByNotes.CommonLocked = CommonLock.Open
                        CustomGlassPatternWeight.Visible = True
                        MilenixVendor.Visible = True
                        VendorQuote.Visible = True
                        MilenixCost.Visible = True
                        MilenixShipCost.Visible = True
                        QuoteLeadTime.Visible = True
                        ' With True Divided Lites grilles on the root window, the list price
                        ' question replaces the cost and shipping cost questions that were just
                        ' shown.
                        If CSSharedFunctions.GetGrilleAppBackEndValue(HighestLevelWindow) = "True Divided Lites" Then
                            MilenixList.Visible = True
                            MilenixCost.Visible = False
                            MilenixShipCost.Visible = False
                        End If
                    ElseIf pCustomGlassPatternApprovalBE = "No" Then
                        ' Clearing the stamp on No means a later Yes stamps the current user
                        ' afresh.
                        CustomGlassPatternApprovedBy.CurrentStringValue = ""
                    End If
                End If
            Else
                ' Other users see the approver and notes only after a Yes, and both are
                ' system-locked so they cannot edit them. This read passes an extra False argument
                ' to GetQuestionCurrentBackEndValue.
                If GetQuestionCurrentBackEndValue(SourceWindow, "Glass", "Custom Glass Pattern Approval", False) = "Yes" Then
                    CustomGlassPatternApprovedBy.Visible = True
                    CustomGlassPatternApprovedBy.Locked = True
                    CustomGlassPatternApprovedBy.CommonLocked = CommonLock.SystemLocked
                    CustomGlassPatternApprovedByNotes.Visible = True
                    CustomGlassPatternApprovedByNotes.Locked = True
                    CustomGlassPatternApprovedByNotes.CommonLocked = CommonLock.SystemLocked
                End If
            End If
            If pGlassType = "Art" Then
                ArtGlass.Visible = True
                ArtGlassCaming.Visible = True
            ElseIf pGlassPattern = "Custom" Then
                CustomPattern.Visible = True
            End If
        End If
        ValidateCurrentQuestion(CustomPattern)
        ValidateCurrentQuestion(ArtGlass)
        ' Only ArtGlassCaming is validated with SourceWindow passed along; the rest use the
        ' one-argument call.
        ValidateCurrentQuestion(ArtGlassCaming, SourceWindow)
        ValidateCurrentQuestion(CustomGlassPatternApproval)
        ValidateCurrentQuestion(CustomGlassPatternApprovedBy)
        ValidateCurrentQuestion(CustomGlassPatternApprovedByNotes)
        ValidateCurrentQuestion(CustomGlassPatternWeight)
        ValidateCurrentQuestion(MilenixVendor)
        ValidateCurrentQuestion(VendorQuote)
        ValidateCurrentQuestion(MilenixCost)
        ValidateCurrentQuestion(MilenixList)
        ValidateCurrentQuestion(MilenixShipCost)
        ValidateCurrentQuestion(QuoteLeadTime)
#If Not Debug Then
        Catch ex As Exception
        End Try
#End If
    End Sub

#End Region
End Class
