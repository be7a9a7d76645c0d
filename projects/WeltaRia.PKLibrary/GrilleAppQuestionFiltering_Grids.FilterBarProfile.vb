' Filters the grille app's bar questions: the interior and exterior bar profiles, custom bar
' profile approval, interior bar profile, bump-ons, wood exterior bar and custom bar size. Each
' Filter method looks up its questions by display name and exits early when a required one is
' missing. It then reads window and sibling answers through GetQuestionCurrentBackEndValue,
' GetGrilleAppBackEndValue and the CC_ helpers, and sets question visibility, answer visibility
' and lock state. Some unwanted answers are hidden at once with SetVisible; others are gathered
' into a list that is passed to ValidateInternalAnswers. Every method that gets past its guards
' finishes by passing its questions to ValidateCurrentQuestion, and the two approval methods share
' one pattern: an approval of Yes reveals and stamps the approved-by question, and No clears it.
Imports ZALDETIA.Services
Imports System.ComponentModel
Imports ZALDETIA.Services.Windows9x
Imports ZALDETIA.Services.Network
Imports System.Windows.Forms
Imports ZALDETIA.Framework
Imports ZALDETIA.Framework.Windows9x
Imports System.Data.SqlClient
Imports WeltaRia.ToolBox
Imports ZALDETIA.DA.Access


Partial Public Class GrilleAppQuestionFiltering_Grids
    Inherits WeltaRia.VSAPKLibrary


#Region "Grids and Bars"

    ''' <summary>
    ''' Decides whether the interior and exterior bar profile questions are shown and which of their
    ''' answers remain. It works from the grille type, the product line flags, the glazing bead,
    ''' sash material, panel sticking and the chosen bar sizes.
    ''' </summary>
    Private Sub FilterBarProfile(ByVal SourceGA As WeltaRia.AGrilleApp)

        Dim InteriorBarProfile As WeltaRia.Question = SourceGA.Questions("Bar Profile - Interior")
        Dim List_Interior As List(Of String)

        Dim ExteriorBarProfile As WeltaRia.Question = SourceGA.Questions("Bar Profile - Exterior")
        Dim Extrerior_Interior As List(Of String)

        Dim WoodExteriorBar As WeltaRia.Question = SourceGA.Questions("Wood Exterior Bar")

        ' Both profile questions are required. Leaving here also skips the validation calls at the
        ' end of the method, so neither question is touched when either one is missing.
        If InteriorBarProfile Is Nothing Then Exit Sub
        If ExteriorBarProfile Is Nothing Then Exit Sub

        ' These lists gather answer names for ValidateInternalAnswers instead of hiding them
        ' directly. They start empty, so a case that adds nothing still passes an empty list.
        List_Interior = New List(Of String)
        Extrerior_Interior = New List(Of String)

        '' Window Based Visibility Filter Constants For Ex/Interior Bar Profile Questions.
        Dim Bar_Interior As Boolean = (GetGrilleAppBackEndValue(SourceGA) = "Wood Removable")
        ' Bar_Interior, on the line above, and this flag compare the same grille back-end value,
        ' so at most one of them is True. When neither is True, neither profile question is made
        ' visible below.
        Dim Bar_InteriorPerformance As Boolean = GetGrilleAppBackEndValue(SourceGA) = "Performance Divided Lites"
        ' The window flags are read once up front, so every condition below tests the same fixed
        ' values.
        Dim IsVinyl As Boolean = CC_IsVinyl(SourceGA.window)
        Dim IsVistaLuxe As Boolean = CC_IsVistaLuxe(SourceGA.window)
        Dim IsVistaLuxeAL As Boolean = CC_IsVistaLuxeAL(SourceGA.window)
        Dim IsVivante As Boolean = CC_IsVivante(SourceGA.window)
        Dim IsStandAloneComponentPartsGlass As Boolean = CC_IsStandAloneComponentPartsGlass(SourceGA.window)
        Dim IsComponentPartsPDLKit As Boolean = CC_IsComponentPartsPDLKit(SourceGA.window)
        Dim IsUserOnDevServer As Boolean = CC_IsUserOnDevServer(SourceGA.window)
        Dim IsInternalUser As Boolean = CC_IsInternal(SourceGA.window)

        Dim IsTripleGlazing As Boolean = CC_IsTripleGlazed(SourceGA.window)

        '' Glass Group.
        Dim GlassWhichContains45MM As Boolean = False
        ' A single glass sub-unit with one of the listed glass types is enough to set the flag.
        ' With no matching sub-unit, or none at all, it stays False. The flag later blocks the
        ' Triangular answer.
        For Each unit As AWindow In CommonConstants.FindSubUnits(SourceGA.window, "Glass")
            Select Case GetQuestionCurrentBackEndValue(unit, "Glass", "Glass Type", True)
                Case "Lami43", "Lami43-TE", "Lami56", "Lami56-TE"
                    GlassWhichContains45MM = True
            End Select
        Next


        '' Window Based Visibility Filter Massive Constants Group.
        Dim PanelThickness As String = GetQuestionCurrentBackEndValue(SourceGA.window, "Unit", "Panel Thickness", True)
        ' These window answers are compared below by exact string match, except PanelThickness,
        ' which is tested with Contains.
        Dim PanelSticking As String = GetQuestionCurrentBackEndValue(SourceGA.window, "Unit", "Panel Sticking", True)
        Dim GlazingBeadType As String = GetQuestionCurrentBackEndValue(SourceGA.window, "Glass", "Glazing Bead", True)
        Dim SashMaterial As String = GetQuestionCurrentBackEndValue(SourceGA.window, "Unit", "Sash Material", True)
        Dim UnitTypeName As String = GetQuestionCurrentBackEndValue(SourceGA.window, "Unit", "Unit Type", True)
        Dim ModelTypeName As String = GetQuestionCurrentBackEndValue(SourceGA.window, "Unit", "Model", True)
        Dim CompPartName As String = GetQuestionCurrentBackEndValue(SourceGA.window, "Unit", "Component Part", True)

        '' Visibility Constants Given Grabbing the Current Answer Properly.
        Dim ExteriorBarSizeConst As String = ""
        ' When the question is missing or unanswered, the value stays as an empty string. An
        ' unanswered Second Bar Size is therefore treated the same as "None" in the Triangular
        ' rule.
        If SourceGA.Questions("Bar Size") IsNot Nothing AndAlso SourceGA.Questions("Bar Size").CurrentAnswer IsNot Nothing Then
            ExteriorBarSizeConst = SourceGA.Questions("Bar Size").CurrentAnswerBackendName
        End If


        Dim SecondBarSizeConst As String = ""
        If SourceGA.Questions("Second Bar Size") IsNot Nothing AndAlso SourceGA.Questions("Second Bar Size").CurrentAnswer IsNot Nothing Then
            SecondBarSizeConst = SourceGA.Questions("Second Bar Size").CurrentAnswerBackendName
        End If

        ' The interior profile is shown for Wood Removable or Performance Divided Lites grilles.
        ' It also needs the window to be none of vinyl, Vivante or VistaLuxeAL, its unit type not
        ' "Glass Only", and the window not stand-alone component parts glass. Neither this block
        ' nor the exterior one ever sets Visible to False except in the component-parts case, so
        ' otherwise the question keeps the visibility it had on entry.
        If InteriorBarProfile Is Nothing = False And ((Bar_Interior Or Bar_InteriorPerformance) And Not (IsVinyl Or IsVivante Or IsVistaLuxeAL) And UnitTypeName <> "Glass Only" And Not IsStandAloneComponentPartsGlass) Then
            InteriorBarProfile.Visible = True

            '2011.10.2
            ' Provision to cover ppp of component parts as wood removable.
            If IsComponentPartsPDLKit And CompPartName = "Exterior Bars" Then
                ' A component-parts PDL kit ordered as Exterior Bars has its interior profile
                ' hidden again right after it is shown.
                InteriorBarProfile.Visible = False
            End If
            '2011.10.2
        End If


        ' Unlike the interior profile, the exterior profile is shown only for Performance Divided
        ' Lites. A Wood Removable grille therefore gets only the interior question.
        If ExteriorBarProfile Is Nothing = False And (Bar_InteriorPerformance And Not (IsVinyl Or IsVivante Or IsVistaLuxeAL) And UnitTypeName <> "Glass Only" And Not IsStandAloneComponentPartsGlass) Then
            ExteriorBarProfile.Visible = True

            '2011.10.2
            ' Provision to cover ppp of component parts as wood removable.
            If IsComponentPartsPDLKit And CompPartName = "Interior Bars" Then
                ' This mirrors the interior case: a kit ordered as Interior Bars hides the
                ' exterior profile.
                ExteriorBarProfile.Visible = False
            End If
            '2011.10.2
        End If


        ' The answer narrowing below runs whether or not the question was made visible above. It
        ' depends only on the glazing bead and the grille type.
        If InteriorBarProfile Is Nothing = False Then
            ' Example: with an "Impact - Ovolo" bead on a Wood Removable grille, Beveled, Square
            ' (S4S), Custom and Triangular are hidden at once. On a Performance Divided Lites
            ' grille, the same four names go into List_Interior instead.
            If GlazingBeadType = "Ovolo" Or GlazingBeadType = "Impact - Ovolo" Or GlazingBeadType = "Secure Glazed - Ovolo" Then
                If Bar_Interior = True Then
                    InteriorBarProfile.Answers.SetVisible(False, "Beveled")
                    InteriorBarProfile.Answers.SetVisible(False, "Square (S4S)")
                    InteriorBarProfile.Answers.SetVisible(False, "Custom")
                    InteriorBarProfile.Answers.SetVisible(False, "Triangular")
                ElseIf Bar_InteriorPerformance = True Then
                    List_Interior.Add("Beveled")
                    List_Interior.Add("Square (S4S)")
                    List_Interior.Add("Custom")
                    List_Interior.Add("Triangular")
                End If
            ElseIf GlazingBeadType = "Beveled" Or GlazingBeadType = "Impact - Beveled" Or GlazingBeadType = "Secure Glazed - Beveled" Then
                ' In this branch the bead profile is Beveled, so the other four profiles are
                ' excluded. They are hidden directly for Wood Removable and listed for Performance
                ' Divided Lites.
                If Bar_Interior = True Then
                    'Ticket 101011-74808
                    InteriorBarProfile.Answers.SetVisible(False, "Ovolo")
                    InteriorBarProfile.Answers.SetVisible(False, "Square (S4S)")
                    InteriorBarProfile.Answers.SetVisible(False, "Custom")
                    InteriorBarProfile.Answers.SetVisible(False, "Triangular")
                ElseIf Bar_InteriorPerformance = True Then
                    List_Interior.Add("Ovolo")
                    List_Interior.Add("Square (S4S)")
                    List_Interior.Add("Custom")
                    List_Interior.Add("Triangular")

                End If
            ElseIf (GlazingBeadType = "Square (S4S)" Or IsVistaLuxe Or GlazingBeadType = "Impact - Square (S4S)" Or GlazingBeadType = "Secure Glazed - Square (S4S)") And Bar_InteriorPerformance Then
                ' This branch applies only to Performance Divided Lites. Any VistaLuxe window
                ' enters it whatever its bead, because IsVistaLuxe alone satisfies the bead part
                ' of the condition.
                List_Interior.Add("Beveled")
                List_Interior.Add("Ovolo")
                List_Interior.Add("Custom")
                ' For VistaLuxe Collection, Triangular stays out of the list, so whether it shows
                ' is left to the Triangular rule further down.
                If SourceGA.window.SeriesName <> "VistaLuxe Collection" Then
                    List_Interior.Add("Triangular")
                End If
            End If

            ' Fiberglass sashes that satisfy CC_KDoorMilenixGlassPDL lose Beveled, Square (S4S)
            ' and Triangular. Each answer is checked for existence first, because indexing a
            ' missing answer returns Nothing.
            If SashMaterial = "Fiberglass" AndAlso CC_KDoorMilenixGlassPDL(SourceGA.window) Then
                If Not InteriorBarProfile.Answers("Beveled") Is Nothing Then
                    InteriorBarProfile.Answers("Beveled").Visible = False
                End If

                If Not InteriorBarProfile.Answers("Square (S4S)") Is Nothing Then
                    InteriorBarProfile.Answers("Square (S4S)").Visible = False
                End If

                If Not InteriorBarProfile.Answers("Triangular") Is Nothing Then
                    InteriorBarProfile.Answers("Triangular").Visible = False
                End If
            End If

            '' Milenix There is no need to show this for 'Performance Divided Lites' bar Profile option for the First Bar...
            '' Given normal restricted conditions. Ref Case #: 1112-12712
            Dim IsTriangularReq As Boolean = False
            ' Triangular survives only when every condition holds. Example: Bar Size 7/8", Second
            ' Bar Size "None" or unanswered, no triple glazing, a panel thickness without 1 3/4",
            ' no listed laminated glass, series "VistaLuxe Collection" and a bead of "Square
            ' (S4S)" or empty. Changing any one of these, for instance a Bar Size of 5/8", leaves
            ' IsTriangularReq False and hides it.
            If Not InteriorBarProfile.Answers("Triangular") Is Nothing Then
                If ExteriorBarSizeConst = "7/8""" And (SecondBarSizeConst = "None" Or SecondBarSizeConst = "") Then
                    If Not (IsTripleGlazing Or PanelThickness.Contains("1 3/4""") Or GlassWhichContains45MM) Then
                        ' Only the VistaLuxe Collection branch can set IsTriangularReq. The Ultra
                        ' Series branch leaves it False for every model, and so does any other
                        ' series.
                        Select Case SourceGA.window.SeriesName
                            Case "Ultra Series"
                                Select Case ModelTypeName
                                    Case "XL Crank Out", "Match XL Crank Out Profile", "EP Push Out", "Match EP Push Out Profile"
                                        If GlazingBeadType = "Square (S4S)" Then
                                        End If
                                    Case Else
                                End Select
                            Case "VistaLuxe Collection"
                                If (GlazingBeadType = "Square (S4S)") Or (GlazingBeadType = "") Then
                                    IsTriangularReq = True
                                End If
                        End Select
                    End If
                End If
            End If
            If IsTriangularReq = False Then
                InteriorBarProfile.Answers.SetVisible(False, "Triangular")
            End If


        End If

        ' ExteriorBarProfile cannot be Nothing here because of the exit near the top. The
        ' non-short-circuit And therefore always has an object when it reads Visible. The answer
        ' rebuild runs only when the question ended up visible.
        If ExteriorBarProfile Is Nothing = False And ExteriorBarProfile.Visible = True Then
            ' All answers are hidden first, so only the answers switched on below remain, and no
            ' earlier visibility carries over.
            ExteriorBarProfile.HideAllAnswers()
            If SourceGA.window.SeriesName = "VistaLuxe Collection" Then
                ExteriorBarProfile.Answers.SetVisible(True, "Square (S4S)")
            Else
                ' The sticking-based choice needs a Wood sash, a non-empty panel sticking and a
                ' Wood Exterior Bar answer of "Yes". Any other combination falls to the
                ' Beveled-only case.
                If SashMaterial = "Wood" And PanelSticking <> "" And GetQuestionCurrentBackEndValue(SourceGA.Questions("Wood Exterior Bar"), True) = "Yes" Then
                    ' Example: with Beveled Sticking, all three profiles are shown, and Ovolo and
                    ' Square (S4S) go into the list, leaving Beveled, the profile matching the
                    ' sticking, as the one kept out of the list. The other two sticking cases
                    ' follow the same pattern.
                    If PanelSticking = "Beveled Sticking" Then
                        ExteriorBarProfile.Answers.SetVisible(True, "Beveled")
                        ExteriorBarProfile.Answers.SetVisible(True, "Square (S4S)")
                        ExteriorBarProfile.Answers.SetVisible(True, "Ovolo")
                        Extrerior_Interior.Add("Ovolo")
                        Extrerior_Interior.Add("Square (S4S)")
                    ElseIf PanelSticking = "Ovolo Sticking" Then
                        ExteriorBarProfile.Answers.SetVisible(True, "Beveled")
                        ExteriorBarProfile.Answers.SetVisible(True, "Square (S4S)")
                        ExteriorBarProfile.Answers.SetVisible(True, "Ovolo")
                        Extrerior_Interior.Add("Beveled")
                        Extrerior_Interior.Add("Square (S4S)")
                    ElseIf PanelSticking = "Square Sticking" Then
                        ExteriorBarProfile.Answers.SetVisible(True, "Beveled")
                        ExteriorBarProfile.Answers.SetVisible(True, "Square (S4S)")
                        ExteriorBarProfile.Answers.SetVisible(True, "Ovolo")
                        Extrerior_Interior.Add("Beveled")
                        Extrerior_Interior.Add("Ovolo")
                    End If
                Else
                    ' Outside VistaLuxe Collection and the wood sticking case, Beveled is the only
                    ' exterior answer turned back on.
                    ExteriorBarProfile.Answers.SetVisible(True, "Beveled")
                End If
            End If
        End If

        ' The interior list is applied both before and after ValidateCurrentQuestion, while the
        ' exterior list is applied only before it. Keep this order when adding steps, because the
        ' validation sees the answer set left by the first pass.
        ValidateInternalAnswers(SourceGA.window, InteriorBarProfile, List_Interior)
        ValidateCurrentQuestion(InteriorBarProfile, SourceGA.window)        '' Milenix Validation Cascading Pattern.
        ValidateInternalAnswers(SourceGA.window, InteriorBarProfile, List_Interior)        '' Milenix Visibility Validation.

        ValidateInternalAnswers(SourceGA.window, ExteriorBarProfile, Extrerior_Interior)     '' Milenix Visibility Validation.
        ValidateCurrentQuestion(ExteriorBarProfile, SourceGA.window)        '' Milenix Validation Cascading Pattern.


    End Sub

    ''' <summary>
    ''' Shows the custom interior bar profile questions when "Custom" is the chosen interior
    ''' profile. Internal users can approve it; other users see the approval results read-only.
    ''' </summary>
    Private Sub FilterCustomBarProfileInterior(ByRef SourceGA As WeltaRia.AGrilleApp)

        Dim CustomBarProfileInterior As WeltaRia.Question = SourceGA.Questions("Custom Bar Profile - Interior")
        Dim CustomBarProfileInteriorApproval As WeltaRia.Question = SourceGA.Questions("Custom Bar Profile - Interior Approval")
        Dim CustomBarProfileInteriorApprovalComments As WeltaRia.Question

        Dim CustomBarProfileInteriorApprovedBy As WeltaRia.Question = SourceGA.Questions("Custom Bar Profile - Interior Approved By")
        CustomBarProfileInteriorApprovalComments = SourceGA.Questions("Custom Bar Profile - Interior Approval Comments")

        Dim CustomBarProfileInteriorEnggListAddOn As WeltaRia.Question = SourceGA.Questions("Custom Bar Profile - Interior List Add-On")
        Dim CustomBarProfileInteriorEnggLeadTime As WeltaRia.Question = SourceGA.Questions("Custom Bar Profile - Int Quote Lead Time(Days)")
        Dim CustomBarProfileNumber As WeltaRia.Question = SourceGA.Questions("Custom Bar Profile# - Interior")
        Dim CustomBarToBarOverlap As WeltaRia.Question
        Dim CustomBarToBeadOverlap As WeltaRia.Question
        CustomBarToBarOverlap = SourceGA.Questions("Custom Bar Profile Bar to Bar Overlap - Interior")
        CustomBarToBeadOverlap = SourceGA.Questions("Custom Bar Profile Bar to Bead Overlap - Interior")

        ' All nine questions must exist. Any missing one ends the method before visibility or
        ' validation runs.
        If CustomBarProfileInterior Is Nothing Then Exit Sub
        If CustomBarProfileInteriorApproval Is Nothing Then Exit Sub
        If CustomBarProfileInteriorApprovedBy Is Nothing Then Exit Sub
        If CustomBarProfileInteriorApprovalComments Is Nothing Then Exit Sub
        If CustomBarProfileInteriorEnggListAddOn Is Nothing Then Exit Sub
        If CustomBarProfileInteriorEnggLeadTime Is Nothing Then Exit Sub
        If CustomBarProfileNumber Is Nothing Then Exit Sub
        If CustomBarToBarOverlap Is Nothing Then Exit Sub
        If CustomBarToBeadOverlap Is Nothing Then Exit Sub

        '' Window Based Visibility Filter Massive Constants Group II.

        '' Visibility Constants Given Grabbing the Current Answer Properly.
        Dim IsUserOnDevServer As Boolean = CC_IsUserOnDevServer(SourceGA.window)

        ' The interior profile question is read without a null check, unlike the Bar Size reads in
        ' FilterBarProfile.
        Dim InteriorBarProfileConst As String = SourceGA.Questions("Bar Profile - Interior").CurrentAnswerBackendName


        ' When the profile is not Custom, nothing here is made visible, but the validation calls
        ' at the end still run.
        If InteriorBarProfileConst = "Custom" Then
            CustomBarProfileInterior.Visible = True

            '' Performance Group CSR.
            If CC_IsInternal(SourceGA.window) Then

                ' Only internal users see the approval question itself. Its answer drives whether
                ' the approved-by stamp and the engineering fields appear.
                CustomBarProfileInteriorApproval.Visible = True
                Dim CustomBarProfileInteriorApprovedByVal As String = GetQuestionCurrentBackEndValue(SourceGA.Questions("Custom Bar Profile - Interior Approval"), True)
                Dim CS_ApprByCCS As String

                If Not CustomBarProfileInteriorApprovedBy Is Nothing Then
                    CS_ApprByCCS = CustomBarProfileInteriorApprovedBy.CurrentStringValue
                    If CustomBarProfileInteriorApprovedByVal = "Yes" Then
                        CustomBarProfileInteriorApprovedBy.Visible = True
                        CustomBarProfileInteriorApprovedBy.Locked = True
                        CustomBarProfileInteriorApprovedBy.CommonLocked = CommonLock.Unlocked
                        ' The stamp is written only while the field is empty, so an existing
                        ' approver stamp is kept on later passes.
                        If CS_ApprByCCS = "" Then
                            ' The approved-by value comes from the "ReturnUserTimeStamp" custom
                            ' string of the window's parent, and the question is left Locked.
                            CustomBarProfileInteriorApprovedBy.CurrentStringValue = CustomString("ReturnUserTimeStamp", SourceGA.window.ParentCommon, SourceGA.window)
                        End If

                        ' Comments stay editable for the internal approver, but are set to
                        ' CommonLock.Locked.
                        CustomBarProfileInteriorApprovalComments.Visible = True
                        CustomBarProfileInteriorApprovalComments.Locked = False
                        CustomBarProfileInteriorApprovalComments.CommonLocked = CommonLock.Locked

                        CustomBarProfileNumber.Visible = True
                        CustomBarToBarOverlap.Visible = True
                        CustomBarToBeadOverlap.Visible = True
                        CustomBarProfileInteriorEnggListAddOn.Visible = True
                        CustomBarProfileInteriorEnggLeadTime.Visible = True

                        ' The profile number question gets an info link to the custom woodparts
                        ' profile procedure document.
                        CustomBarProfileNumber.InfoLinkURL = CSSharedFunctions.GetInfoLinkURL("CustomWoodpartsProfileProcedure.pdf")
                        CustomBarProfileNumber.InfoLinkToolTipMessage = "Custom Woodparts Profile Procedure"
                        CustomBarProfileNumber.InfoLinkIconURL = "QA\Milenix\Images\General\InfoLinkIcon.ico"


                    ElseIf CustomBarProfileInteriorApprovedByVal = "No" Then
                        ' An approval of "No" clears the stamp, so switching back to "Yes" writes
                        ' a fresh one.
                        CustomBarProfileInteriorApprovedBy.CurrentStringValue = ""
                    End If
                End If
            Else
                ' Non-internal users never see the approval question. When it reads "Yes", they
                ' get the approved-by, comments and profile number questions, all Locked.
                If GetQuestionCurrentBackEndValue(SourceGA.Questions("Custom Bar Profile - Interior Approval"), False) = "Yes" Then
                    CustomBarProfileInteriorApprovedBy.Visible = True
                    CustomBarProfileInteriorApprovedBy.Locked = True
                    CustomBarProfileInteriorApprovedBy.CommonLocked = CommonLock.Unlocked

                    CustomBarProfileInteriorApprovalComments.Visible = True
                    CustomBarProfileInteriorApprovalComments.Locked = True
                    CustomBarProfileInteriorApprovalComments.CommonLocked = CommonLock.Unlocked

                    CustomBarProfileNumber.Visible = True
                    CustomBarProfileNumber.Locked = True
                    CustomBarProfileNumber.CommonLocked = CommonLock.Unlocked

                End If
            End If

        End If

        '' Milenix Validation Cascading Pattern.
        ValidateCurrentQuestion(CustomBarProfileInterior, Nothing)
        ' Validation runs for all nine questions regardless of the Custom branch. The first four
        ' pass Nothing for the window, and the rest pass the window.
        ValidateCurrentQuestion(CustomBarProfileInteriorApproval, Nothing)
        ValidateCurrentQuestion(CustomBarProfileInteriorApprovedBy, Nothing)
        ValidateCurrentQuestion(CustomBarProfileInteriorApprovalComments, Nothing)

        '' Added -Code Changes. Ticket 020312-36430
        ValidateCurrentQuestion(CustomBarProfileInteriorEnggListAddOn, SourceGA.window)
        ValidateCurrentQuestion(CustomBarProfileInteriorEnggLeadTime, SourceGA.window)

        '' Added -Ticket 032612-36862
        ValidateCurrentQuestion(CustomBarProfileNumber, SourceGA.window)

        '' Added -Ticket 040712-37073
        ValidateCurrentQuestion(CustomBarToBarOverlap, SourceGA.window)
        ValidateCurrentQuestion(CustomBarToBeadOverlap, SourceGA.window)

    End Sub

    ''' <summary>
    ''' Shows the "Interior Bar Profile" question only for Performance Divided Lites on Windquest
    ''' windows. Every other case goes straight to validation.
    ''' </summary>
    Private Sub FilterInteriorBarProfile(ByVal SourceGA As WeltaRia.AGrilleApp)

        Dim InteriorBarProfile As WeltaRia.Question = SourceGA.Questions("Interior Bar Profile")
        If InteriorBarProfile Is Nothing Then Exit Sub

        If GetGrilleAppBackEndValue(SourceGA) = "Performance Divided Lites" Then
            'modified for Mavericks #67706 on 8/2/2013
            If CC_IsWindquest(SourceGA.window) Then
                ' The Performance answer is tested with Contains, so any answer containing "Energy
                ' Performance" keeps the question hidden.
                If Not GetQuestionCurrentBackEndValue(SourceGA.window, "Performance", "Performance", True).Contains("Energy Performance") Then
                    InteriorBarProfile.Visible = True

                    ' Single-hung, double-hung and single-slider units lose the "Standard" answer,
                    ' if that answer exists.
                    If CC_IsSingleHung(SourceGA.window) = True Or CC_IsDoubleHung(SourceGA.window) = True Or CC_IsSingleSlider(SourceGA.window) = True Then
                        If InteriorBarProfile.Answers("Standard") Is Nothing = False Then
                            InteriorBarProfile.Answers("Standard").Visible = False
                        End If
                    End If
                End If

            End If

        End If

        ValidateCurrentQuestion(InteriorBarProfile, Nothing)

    End Sub

    ''' <summary>
    ''' Shows the "Bump Ons" question for vinyl or Forgent windows and lists its five answers for
    ''' ValidateInternalAnswers.
    ''' </summary>
    Private Sub FilterBumpOns(ByVal SourceGA As WeltaRia.AGrilleApp)

        Dim BumpOns As WeltaRia.Question = SourceGA.Questions("Bump Ons")
        If BumpOns Is Nothing Then Exit Sub

        Dim BumpInternalList As New List(Of String)

        If CC_IsVinyl(SourceGA.window) = True Or CC_IsAnyForgent(SourceGA.window) = True Then
            Dim CanDisplay As Boolean = True

            ' For Performance Divided Lites, the question stays hidden when Internal Spacers is
            ' "None" or empty. Other grille types skip the spacer check.
            If GetGrilleAppBackEndValue(SourceGA) = "Performance Divided Lites" Then
                ' per transom 1182717618 12/23/2011
                ' do not show glue chip question if there is no spacer hardware
                Dim Spacer As String = GetQuestionCurrentBackEndValue(SourceGA.Questions("Internal Spacers"), True)
                If Spacer = "None" Or Spacer = "" Then
                    CanDisplay = False
                End If
            End If

            ' The five answer names are added only when the question is shown, so a hidden
            ' question passes an empty list.
            If CanDisplay = True Then
                BumpOns.Visible = True
                BumpInternalList.Add("Vendor Standard")
                BumpInternalList.Add("Per Drawing")
                BumpInternalList.Add("Every Intersection")
                BumpInternalList.Add("Tallest - Per Drawing")
                BumpInternalList.Add("Tallest - Every Intersection")
            End If
        End If

        ' Here ValidateCurrentQuestion runs before ValidateInternalAnswers, the reverse of the
        ' order used in FilterWoodExteriorBar.
        ValidateCurrentQuestion(BumpOns, Nothing)
        ValidateInternalAnswers(SourceGA.window, BumpOns, BumpInternalList)        '' Milenix Visibility Validation.
    End Sub

    ''' <summary>
    ''' Shows "Wood Exterior Bar" for unfinished Heritage or Ultra windows with Performance Divided
    ''' Lites. FilterBarProfile reads this question's "Yes" when it builds the exterior profile
    ''' answers.
    ''' </summary>
    Private Sub FilterWoodExteriorBar(ByVal SourceGA As WeltaRia.AGrilleApp)

        Dim WoodExteriorBar As WeltaRia.Question = SourceGA.Questions("Wood Exterior Bar")
        If WoodExteriorBar Is Nothing Then Exit Sub

        Dim WoodExteriorBarList As New List(Of String)

        If GetGrilleAppBackEndValue(SourceGA) = "Performance Divided Lites" Then
            If CC_IsHeritage(SourceGA.window) Or CC_IsUltra(SourceGA.window) Then
                Dim SashFinish As String = GetQuestionCurrentBackEndValue(SourceGA.window, "Species-Finish-Color", "Exterior Sash Finish", True)
                Dim PanelSticking As String = GetQuestionCurrentBackEndValue(SourceGA.window, "Unit", "Panel Sticking", True)
                Dim SashMaterial As String = GetQuestionCurrentBackEndValue(SourceGA.window, "Unit", "Sash Material", True)

                ' Only the exterior sash finish "Unfinished" makes the question visible. Other
                ' finishes leave its visibility unchanged and its list empty.
                If SashFinish = "Unfinished" Then
                    WoodExteriorBar.Visible = True
                    ' Wood sashes with Ovolo or Square sticking have "No" hidden outright. Every
                    ' other unfinished case lists "No" for ValidateInternalAnswers instead.
                    If SashMaterial = "Wood" And (PanelSticking = "Ovolo Sticking" Or PanelSticking = "Square Sticking") Then
                        WoodExteriorBar.Answers.SetVisible(False, "No")
                    Else
                        WoodExteriorBarList.Add("No")
                    End If
                End If
            End If
        End If

        ValidateInternalAnswers(SourceGA.window, WoodExteriorBar, WoodExteriorBarList)        '' Milenix Visibility Validation.
        ValidateCurrentQuestion(WoodExteriorBar, Nothing)

    End Sub


#End Region

#Region "Bar Sizes"

    ''' <summary>
    ''' Shows the custom bar size and second bar size questions when either chosen bar size is
    ''' "Custom". It then applies the same approval pattern as the custom interior profile, without
    ''' the profile number and overlap questions.
    ''' </summary>
    Private Sub FilterCustomBarSize(ByVal SourceGA As WeltaRia.AGrilleApp)

        Dim CustomBarSize As WeltaRia.Question = SourceGA.Questions("Custom Bar Size")
        Dim CustomSecondBarSize As WeltaRia.Question = SourceGA.Questions("Custom Second Bar Size")

        Dim CustomBarSizeApproval As WeltaRia.Question = SourceGA.Questions("Custom Bar Size Approval")
        Dim CustomBarSizeApprovedBy As WeltaRia.Question = SourceGA.Questions("Custom Bar Size Approved By")
        Dim CustomBarSizeApprovalComments As WeltaRia.Question = SourceGA.Questions("Custom Bar Size Approval Comments")
        Dim CustomBarSizeEnggListAddOn As WeltaRia.Question = SourceGA.Questions("Custom Bar Size List Add-on")
        Dim CustomBarSizeEnggLeadTime As WeltaRia.Question = SourceGA.Questions("Custom Bar Size Leadtime")

        ' Six questions are required. CustomSecondBarSize is not among them, although it is used
        ' when Second Bar Size is "Custom".
        If CustomBarSize Is Nothing Then Exit Sub
        If CustomBarSizeApproval Is Nothing Then Exit Sub
        If CustomBarSizeApprovedBy Is Nothing Then Exit Sub
        If CustomBarSizeApprovalComments Is Nothing Then Exit Sub
        If CustomBarSizeEnggListAddOn Is Nothing Then Exit Sub
        If CustomBarSizeEnggLeadTime Is Nothing Then Exit Sub

        Dim PanelThickness As String = GetQuestionCurrentBackEndValue(SourceGA.window, "Unit", "Panel Thickness", True)

        Dim ExteriorBarSize As String = ""
        ' A missing or unanswered bar size question gives an empty string, which never equals
        ' "Custom".
        If SourceGA.Questions("Bar Size") IsNot Nothing AndAlso SourceGA.Questions("Bar Size").CurrentAnswer IsNot Nothing Then
            ExteriorBarSize = SourceGA.Questions("Bar Size").CurrentAnswerBackendName
        End If

        Dim SecondBarSize As String = ""
        If SourceGA.Questions("Second Bar Size") IsNot Nothing AndAlso SourceGA.Questions("Second Bar Size").CurrentAnswer IsNot Nothing Then
            SecondBarSize = SourceGA.Questions("Second Bar Size").CurrentAnswerBackendName
        End If

        ' Each custom size question is shown only for the size that is "Custom". Example: Bar Size
        ' "Custom" with Second Bar Size "None" shows CustomBarSize only, and the approval block
        ' still runs.
        If CustomBarSize Is Nothing = False And (ExteriorBarSize = "Custom" Or SecondBarSize = "Custom") Then
            If ExteriorBarSize = "Custom" Then
                CustomBarSize.Visible = True
                '2011.11.1
            End If

            If SecondBarSize = "Custom" Then
                CustomSecondBarSize.Visible = True
                '2011.11.1
            End If

            '' Performance Group CSR.
            If CC_IsInternal(SourceGA.window) Then
                CustomBarSizeApproval.Visible = True
                Dim CustomBarSizeApprovedByVal As String = GetQuestionCurrentBackEndValue(SourceGA.Questions("Custom Bar Size Approval"), True)
                Dim CS_ApprByCCS As String

                If CustomBarSizeApprovedBy Is Nothing = False Then
                    CS_ApprByCCS = CustomBarSizeApprovedBy.CurrentStringValue

                    If CustomBarSizeApprovedByVal = "Yes" Then
                        CustomBarSizeApprovedBy.Visible = True
                        CustomBarSizeApprovedBy.Locked = True
                        CustomBarSizeApprovedBy.CommonLocked = CommonLock.Unlocked
                        ' As with the profile approval, the stamp is written once while empty, and
                        ' an approval of "No" clears it.
                        If CS_ApprByCCS = "" Then
                            CustomBarSizeApprovedBy.CurrentStringValue = CustomString("ReturnUserTimeStamp", SourceGA.window.ParentCommon, SourceGA.window)
                        End If

                        CustomBarSizeApprovalComments.Visible = True
                        CustomBarSizeApprovalComments.Locked = False
                        CustomBarSizeApprovalComments.CommonLocked = CommonLock.Locked

                        CustomBarSizeEnggListAddOn.Visible = True
                        CustomBarSizeEnggLeadTime.Visible = True

                    ElseIf CustomBarSizeApprovedByVal = "No" Then
                        CustomBarSizeApprovedBy.CurrentStringValue = ""
                    End If
                End If
            Else
                ' Non-internal users see only the approved-by and comments questions, both Locked.
                ' The list add-on and lead time questions stay hidden for them.
                If GetQuestionCurrentBackEndValue(SourceGA.Questions("Custom Bar Size Approval"), False) = "Yes" Then
                    CustomBarSizeApprovedBy.Visible = True
                    CustomBarSizeApprovedBy.Locked = True
                    CustomBarSizeApprovedBy.CommonLocked = CommonLock.Unlocked

                    CustomBarSizeApprovalComments.Visible = True
                    CustomBarSizeApprovalComments.Locked = True
                    CustomBarSizeApprovalComments.CommonLocked = CommonLock.Unlocked
                End If
            End If

        End If

        ' This filter runs whether or not a custom size was chosen. A panel thickness of exactly 2
        ' 1/4" hides the five listed sizes from 1 3/8" to 1 5/8" where they exist.
        If PanelThickness = "2 1/4""" Then
            If Not CustomBarSize.Answers("1 3/8""") Is Nothing Then
                CustomBarSize.Answers("1 3/8""").Visible = False
            End If
            If Not CustomBarSize.Answers("1 7/16""") Is Nothing Then
                CustomBarSize.Answers("1 7/16""").Visible = False
            End If
            If Not CustomBarSize.Answers("1 1/2""") Is Nothing Then
                CustomBarSize.Answers("1 1/2""").Visible = False
            End If
            If Not CustomBarSize.Answers("1 9/16""") Is Nothing Then
                CustomBarSize.Answers("1 9/16""").Visible = False
            End If
            If Not CustomBarSize.Answers("1 5/8""") Is Nothing Then
                CustomBarSize.Answers("1 5/8""").Visible = False
            End If
        End If

        '' Milenix Validation Cascading Pattern.
        ValidateCurrentQuestion(CustomBarSize, Nothing)
        ' CustomSecondBarSize is never passed to ValidateCurrentQuestion, unlike the six required
        ' questions.
        ValidateCurrentQuestion(CustomBarSizeApproval, Nothing)
        ValidateCurrentQuestion(CustomBarSizeApprovedBy, Nothing)
        ValidateCurrentQuestion(CustomBarSizeApprovalComments, Nothing)

        '' Added -Code Changes. Ticket 020312-36430
        ValidateCurrentQuestion(CustomBarSizeEnggListAddOn, SourceGA.window)
        ValidateCurrentQuestion(CustomBarSizeEnggLeadTime, SourceGA.window)


    End Sub

#End Region

End Class
