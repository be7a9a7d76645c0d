' Sets which interior-casing questions and answers are visible for a wrapping, based on the
' windows and mulls in a SubMullGroup. Each Validate_ routine takes its question ByRef and exits
' early when it is Nothing. It then builds flags from oSMG.WIDs, from CC_ predicates and from the
' current backend values in the "Casing-Jambs-Trim" group, shows or hides the question or single
' answers, and ends with ValidateCurrentQuestion. Several routines read the current "Interior
' Casing/Accessories" answer, which Validate_InteriorCasing itself may change, so their results
' depend on which answer that question holds when they run. Every routine that reads oSMG.WIDs(0)
' needs at least one window in the group.
Option Strict Off
Option Explicit On

Imports System.Environment
Imports WeltaRia.PKLibrary.CSSharedFunctions
Imports WeltaRia.PKLibrary.WrappingQuestionFiltering_CoreError
Imports WeltaRia.PKLibrary.CommonConstants
Imports WeltaRia.PKLibrary.MullHelpers

Partial Public Class WrappingQuestionFiltering_Casing
    Inherits VSAPKLibrary

#Region "Validates - Interior Casing Wrapping"

    ''' <summary>
    ''' Gathers series and product-type flags across all windows, then picks one casing code in
    ''' strInteriorCasing through a priority chain. That code drives attribute lookup "137", which
    ''' decides which answers are shown. Hiding rules for radius, component, lineal and door cases
    ''' follow. When no code is chosen, answer visibility is left untouched and only
    ''' ValidateInternalAnswers and ValidateCurrentQuestion run.
    ''' </summary>
    Private Sub Validate_InteriorCasing(ByVal SourceWrap As AVSAWrapping, ByVal oSMG As SubMullGroup,
                                        ByVal strSeries As String, ByRef InteriorCasing As Question, ByRef InteriorCasingRadiusOnly As Question)
        'If the interior casing has already been answered then all other interior casing options should disappear unless changed
        If InteriorCasing Is Nothing Then Exit Sub

        Dim blnLatitude, blnAdvantage, blnHeritage, blnUltra, blnTeutonic, blnVistaLuxe, blnWindquest, blnRadiusHead,
            blnHasRadius, blnForgent, blnVivante, blnOnServer, blnFSCSlidingDoor, bln3_4SlidingDoor, blnFoldingDoor,
            blnExteriorDoor, blnSwingingDoorTransom, blnSlidingDoor, blnTransom, blnComponentParts,
            blnComponentPartsIntCasing, blnLinealBulkParts, blnLinealIntCasing, blnOctagonOnly, blnCircleOnly,
            HasBasement, blnBowBayOnly, blnInternal, blnIsVX_Rectangle As Boolean
        ' 20100913 Added parse to fix Access issue
        Dim dblJambDepth, dblBase, dblJambDef As Double
        ' Answer names that ValidateInternalAnswers removes at the end; only the ALL4000 branch
        ' adds to it.
        Dim strInternalCasingsToRemove As New List(Of String)
        ' Stays empty unless a rule below picks a code; empty means the whole answer-filtering
        ' block is skipped.
        Dim strInteriorCasing As String = ""
        Dim strCurrentFrame, strJambBase, strJambDefault As String
        blnVivante = False
        blnLatitude = False
        blnTeutonic = False
        blnWindquest = False
        blnVistaLuxe = False
        blnAdvantage = False
        blnForgent = False
        blnHeritage = False
        blnUltra = False
        blnCircleOnly = False
        blnOctagonOnly = False
        blnExteriorDoor = False
        bln3_4SlidingDoor = False
        blnSlidingDoor = False
        blnRadiusHead = False
        blnHasRadius = False
        blnSwingingDoorTransom = False
        blnFoldingDoor = False
        blnFSCSlidingDoor = False
        blnTransom = False
        HasBasement = False
        blnBowBayOnly = False
        ' Starts True and is cleared by any window whose shape is not "Rectangle", so it stays
        ' True only when every window matches, or when the list is empty.
        blnIsVX_Rectangle = True
        blnComponentParts = False
        dblJambDepth = 0
        dblBase = 0
        dblJambDef = 0
        blnComponentPartsIntCasing = False
        blnLinealBulkParts = False
        blnLinealIntCasing = False
        blnInternal = False
        blnOnServer = False


        ' Only used to detect a "Head Expander" prep in the radius branch of the priority chain.
        Dim PerimeterPrepQ As Question = SourceWrap.QuestionGroups("Casing-Jambs-Trim").Questions("Replacement Prep")
        Dim strCurrentPrep As String = CStr(CommonConstants.GetQuestionCurrentBackEndValue(PerimeterPrepQ, True))


        ' Matching is by substring through an ElseIf chain, so one window sets at most one series
        ' flag, the first that matches in this order. Flags add up across windows, so a mixed
        ' group can set several.
        For Each wndWindow As Window In oSMG.WIDs
            If wndWindow.SeriesName.ToString.Contains("Latitude") Then
                blnLatitude = True
            ElseIf wndWindow.SeriesName.ToString.Contains("Teutonic") Then
                blnTeutonic = True
            ElseIf wndWindow.SeriesName.ToString.Contains("Windquest") Then
                blnWindquest = True
            ElseIf wndWindow.SeriesName.ToString.Contains("Advantage") Then
                blnAdvantage = True
            ElseIf wndWindow.SeriesName.ToString.Contains("Forgent") Then
                blnForgent = True
            ElseIf wndWindow.SeriesName.ToString.Contains("Heritage") Then
                blnHeritage = True
            ElseIf wndWindow.SeriesName.ToString.Contains("Ultra") Then
                blnUltra = True
            ElseIf wndWindow.SeriesName.ToString.Contains("VistaLuxe") Then
                blnVistaLuxe = True
            ElseIf wndWindow.SeriesName.ToString.Contains("Vivante") Then
                blnVivante = True
            End If
        Next

        ' blnHasRadius is True when any of blnLatitude, blnWindquest, blnTeutonic or blnForgent is
        ' set and none of blnHeritage, blnUltra or blnVistaLuxe is. For example, a group with one
        ' window flagged blnLatitude and one flagged blnUltra gets False.
        If (blnLatitude Or blnWindquest Or blnTeutonic Or blnForgent) And Not (blnHeritage Or blnUltra Or blnVistaLuxe) Then
            blnHasRadius = True
        End If

        ' Each flag turns True if any single window passes the predicate. Despite their names,
        ' blnCircleOnly, blnOctagonOnly and blnBowBayOnly need just one matching window, not all
        ' of them.
        For intCounter As Integer = 0 To oSMG.WIDs.Count - 1
            If CC_IsRadiusHead(oSMG.WIDs(intCounter)) Then
                blnRadiusHead = True
            End If
            If CC_IsFullCircleOval(oSMG.WIDs(intCounter)) Then
                blnCircleOnly = True
            End If
            If CC_IsOctagon(oSMG.WIDs(intCounter)) Then
                blnOctagonOnly = True
            End If
            If CC_IsExteriorDoor(oSMG.WIDs(intCounter)) Then
                blnExteriorDoor = True
            End If
            If CC_IsFoldingDoorOrWindow(oSMG.WIDs(intCounter)) Then
                blnFoldingDoor = True
            End If
            If CC_IsSwingingDoorTransom(oSMG.WIDs(intCounter)) Then
                blnSwingingDoorTransom = True
            End If
            If CC_IsSlidingDoor(oSMG.WIDs(intCounter)) Then ' 08/14/2008 Access Issue
                blnSlidingDoor = True
            End If
            If CC_IsFSCSlidingDoor(oSMG.WIDs(intCounter)) Then
                blnFSCSlidingDoor = True
            End If
            If CC_IsFSCSlidingDoorTransom(oSMG.WIDs(intCounter)) Then
                bln3_4SlidingDoor = True
            End If
            If CC_IsTransom(oSMG.WIDs(intCounter)) Then
                blnTransom = True
            End If
            If CC_IsBasement(oSMG.WIDs(intCounter)) Then
                HasBasement = True
            End If
            If CC_IsBowBay(oSMG.WIDs(intCounter)) Then
                blnBowBayOnly = True
            End If
            If Not oSMG.WIDs(intCounter).Shape.ToString = "Rectangle" Then
                blnIsVX_Rectangle = False
            End If
            If CC_IsComponentParts(oSMG.WIDs(intCounter)) Then
                blnComponentParts = True
            End If
            If CC_IsComponentPartsIntCasing(oSMG.WIDs(intCounter)) Then
                blnComponentPartsIntCasing = True
            End If
            If CC_IsLinealBulkParts(oSMG.WIDs(intCounter)) Then
                blnLinealBulkParts = True
            End If
            If CC_IsLinealInteriorCasing(oSMG.WIDs(intCounter)) Then
                blnLinealIntCasing = True
            End If
            If CC_IsInternal(oSMG.WIDs(intCounter)) Then
                blnInternal = True
            End If
            If CC_IsUserOnDevServer(oSMG.WIDs(intCounter)) Then
                blnOnServer = True
            End If
        Next

        ' Jamb values arrive as fraction strings and are converted with Frac2Num below. An empty
        ' value leaves the matching number at 0.
        strCurrentFrame = CommonConstants.GetQuestionCurrentBackEndValue(SourceWrap, "Casing-Jambs-Trim", "Jamb Depth", True)
        strJambBase = CommonConstants.GetQuestionCurrentBackEndValue(SourceWrap, "Casing-Jambs-Trim", "Jamb Base", False)
        strJambDefault = CommonConstants.GetQuestionCurrentBackEndValue(SourceWrap, "Casing-Jambs-Trim", "Jamb Default", False)
        Dim strUnit As String = CommonConstants.GetQuestionCurrentBackEndValue(SourceWrap, "Casing-Jambs-Trim", "Display Unit", True) ' 20100913 Added to replace tcUnit.Text
        ' Taken from the first window only; later used to hide the 3-sided drywall receptor for
        ' "Sill" pieces.
        Dim strPiece As String = CommonConstants.GetQuestionCurrentBackEndValue(oSMG.WIDs(0), "Unit", "Which Piece", True)

        ' 20100913 Added parse to fix Access issue and changed values from old dblJambDepth to strCurrentFrame for parse
        If strCurrentFrame <> "" Then
            dblJambDepth = CommonConstants.Frac2Num(strCurrentFrame)
        End If

        ' 20100913 Added parse to fix Access issue
        If strJambBase <> "" Then
            dblBase = CommonConstants.Frac2Num(strJambBase)
        End If

        If strJambDefault <> "" Then
            dblJambDef = CommonConstants.Frac2Num(strJambDefault)
        End If

        ' Ordered chain in which the first true condition sets the code. Radius with bow/bay, or
        ' radius with a head-expander prep, gets "None". blnAdvantage beats every door and shape
        ' check. Non-radius doors, and transoms without a radius head, get "DSP" only when Display
        ' Unit is neither empty nor "No". Example: a non-radius sliding door with Display Unit
        ' "No", no circle, no radius head and no blnForgent ends with no code at all.
        If blnHasRadius And blnBowBayOnly Then
            strInteriorCasing = "None"
        ElseIf blnHasRadius And strCurrentPrep.Contains("Head Expander") Then
            strInteriorCasing = "None"
        ElseIf blnAdvantage Then
            strInteriorCasing = "ALL800"
        ElseIf Not blnHasRadius And (blnSlidingDoor Or blnExteriorDoor Or blnFoldingDoor Or (blnTransom And Not blnRadiusHead)) And strUnit <> "" And strUnit <> "No" Then
            strInteriorCasing = "DSP"
        ElseIf Not blnHasRadius And ((blnCircleOnly Or blnRadiusHead) Or strUnit = "Tabletop Display" Or strUnit = "Wall Display") Then
            strInteriorCasing = "ALL1000"   ' Circles or radius heads not on the radius series
        ElseIf (blnHasRadius And (blnCircleOnly Or blnRadiusHead Or blnOctagonOnly) Or blnForgent) Then
            strInteriorCasing = "ALL2000"   ' Circles
        ElseIf (blnHasRadius And (blnExteriorDoor Or blnSwingingDoorTransom)) Then
            ' Radius doors and swinging-door transoms default to ALL9000; blnTeutonic overrides
            ' that with "4500".
            strInteriorCasing = "ALL9000"
            If blnTeutonic Then
                strInteriorCasing = "4500"
            End If
            ' 20061020 Changed to check for Teutonic series and scenario regardless of bulk or parts
        ElseIf blnHasRadius Then
            ' The catch-all radius case, and the only branch that queues "Custom" for removal.
            strInteriorCasing = "ALL4000"
            strInternalCasingsToRemove.Add("Custom") ' 20090528 Request to remove the custom casing option when applicable
            If blnTeutonic Then
                strInteriorCasing = "4500"
            End If
        End If

        ' 20110708 comp pt choice
        If (strUnit = "Tabletop Display" Or strUnit = "Wall Display") And strSeries <> "Vivante Windows and Doors" Then
            InteriorCasing.Visible = True
        End If

        '3/15/2016 part of PK-5685_Move CC,CB, CCs to VX projects
        If blnTeutonic Then 'reapply if we are going with the 4500
            ' 7/8/2016 PK-3019
            If blnOnServer Then
                If blnComponentPartsIntCasing Then
                    strInteriorCasing = "COMP-4500"
                End If
            End If
        End If

        '08/19/2021 PK-7921 Don't allow IC to be selected for CC, CB, and CCs for Latitudes
        '04/18/2022 PK-8959 Only check if Complimentary
        If (blnLinealIntCasing) And blnHasRadius Then
            If strSeries = "Latitude Series" Then
                strInteriorCasing = "COMP-1"
            Else
                'If CBCCandCCs then display this value
                strInteriorCasing = "COMP-WQ1"
            End If

        ElseIf (blnComponentPartsIntCasing Or blnLinealIntCasing) And Not blnHasRadius Then

            strInteriorCasing = "COMP-2"

        End If

        If strInteriorCasing <> "" Then
            InteriorCasing.Visible = True
            ' Hiding everything and then showing only the answers the lookup approves turns the
            ' lookup into a whitelist. Any result other than the text "True" leaves the answer
            ' hidden.
            InteriorCasing.HideAllAnswers()

            For Each InteriorCasingAnswer As Answer In InteriorCasing.Answers
                ' The lookup is keyed by the first window, attribute "137", the chosen code and
                ' the answer's backend name.
                Dim strValue As String = CommonConstants.PK_LookupAttribute(oSMG.WIDs(0), "137", strInteriorCasing, InteriorCasingAnswer.BackendName, "-")
                If strValue = "True" Then
                    InteriorCasingAnswer.Visible = True
                End If
                '08/17/2021 PK-7559 Changes to Drywall Receptor options
                If (blnHasRadius And InteriorCasingAnswer.Visible = True) Then
                    Select Case InteriorCasingAnswer.BackendName
                        Case "Drywall Receptor - 3 sides"
                            '03/01/2016 Task 525
                            If (dblJambDepth > dblBase Or (blnLatitude And HasBasement) Or blnWindquest Or blnCircleOnly Or blnOctagonOnly Or blnForgent) Then InteriorCasingAnswer.Visible = False
                        Case "Drywall Receptor - 4 sides"
                            '03/01/2016 Task 525
                            If (dblJambDepth > dblBase Or (blnLatitude And HasBasement) Or blnWindquest Or blnExteriorDoor Or blnSlidingDoor Or blnForgent) Then InteriorCasingAnswer.Visible = False
                        Case "Frame Expander"
                            ' Example: dblJambDepth 5 against dblBase 4.5 hides Frame Expander, as
                            ' does any circle or radius-head window.
                            If dblJambDepth > dblBase Or (blnCircleOnly Or blnRadiusHead) Then InteriorCasingAnswer.Visible = False
                    End Select

                End If
            Next

            '03/01/2016 Task 525
            If Not InteriorCasing.CurrentAnswer Is Nothing Then
                If InteriorCasing.CurrentAnswer.BackendName.Contains("(radius piece only)") Then
                    If Not InteriorCasingRadiusOnly Is Nothing Then
                        If Not InteriorCasingRadiusOnly.Answers("Yes") Is Nothing Then InteriorCasingRadiusOnly.CurrentAnswer = InteriorCasingRadiusOnly.Answers("Yes")
                    End If
                    If InteriorCasing.CurrentAnswerBackendName.StartsWith("Colonial") Then
                        If Not InteriorCasing.Answers("Colonial - Profile 8802") Is Nothing Then InteriorCasing.CurrentAnswer = InteriorCasing.Answers("Colonial - Profile 8802")
                    ElseIf InteriorCasing.CurrentAnswerBackendName.StartsWith("Ranch") Then
                        If Not InteriorCasing.Answers("Ranch - Profile 8800") Is Nothing Then InteriorCasing.CurrentAnswer = InteriorCasing.Answers("Ranch - Profile 8800")
                    End If

                End If

            End If

            If Not InteriorCasing Is Nothing Then
                ' In component-part groups the question is hidden unless component interior casing
                ' applies. When it applies, "None" is hidden, and for "Sill" pieces the 3-sided
                ' drywall receptor is also hidden.
                If blnComponentParts Then
                    If Not blnComponentPartsIntCasing Then
                        InteriorCasing.Visible = False
                    ElseIf blnComponentPartsIntCasing Then
                        InteriorCasing.Answers("None").Visible = False
                        '8/19/2021 PK-7921 Prevent CC, CB and Cc from having DC3S IC option
                        If strPiece = "Sill" Then
                            If Not InteriorCasing.Answers("Drywall Receptor - 3 sides") Is Nothing Then InteriorCasing.Answers("Drywall Receptor - 3 sides").Visible = False
                        End If
                    End If
                End If
            End If
            '03/01/2016 Task 525
            If Not blnInternal And blnHasRadius And InteriorCasing.Visible Then InteriorCasing.Answers("Custom").Visible = False

            If Not InteriorCasing Is Nothing Then
                ' Lineal bulk parts hide the whole question unless lineal interior casing is also
                ' present.
                If blnLinealBulkParts And Not blnLinealIntCasing Then
                    InteriorCasing.Visible = False
                End If
            End If

            '12/19/2013 Forgent can only use the add-on radius head product, no trim; disallowed when FSC's are selected
            If blnForgent And Not (Not strUnit = "No" Or blnRadiusHead) Or blnVivante Or blnFSCSlidingDoor Or bln3_4SlidingDoor Then
                InteriorCasing.Visible = False
            End If
        End If

        ' Build ICs Internal Casing List - No need to parse on values coming from Access... true/false
        ValidateInternalAnswers(oSMG.WIDs(0), InteriorCasing, strInternalCasingsToRemove)

        ' New conmmand to trap for error 3/1/10
        ValidateCurrentQuestion(InteriorCasing)
    End Sub
#End Region

#Region "Validate - Interior Casing Radius Only Wrapping"
    ''' <summary>
    ''' Can only turn the radius-only question visible, never hide it. That happens when the current
    ''' casing is Colonial 8802, Ranch 8800, any "Profile 88" answer or "Custom", the first window's
    ''' unit type is not "Component Part Kit", and at least one window is a radius head that is not
    ''' a full circle or oval.
    ''' </summary>
    Private Sub Validate_InteriorCasingRadiusOnly(ByVal SourceWrap As AVSAWrapping, ByVal oSMG As SubMullGroup, ByRef InteriorCasingRadiusOnly As Question)
        ' 20091216 Per Paradigm Connect Shared Functions

        Dim strInteriorCasing As String
        Dim strUnitType As String
        Dim aWid As AWindow
        Dim blnHasRadius As Boolean

        If InteriorCasingRadiusOnly Is Nothing Then Exit Sub

        ' 20091216 Per Paradigm Connect Shared Functions
        strInteriorCasing = CommonConstants.GetQuestionCurrentBackEndValue(SourceWrap, "Casing-Jambs-Trim", "Interior Casing/Accessories", True)
        strUnitType = CommonConstants.GetQuestionCurrentBackEndValue(oSMG.WIDs(0), "Unit", "Unit Type", True)

        ' 20091216 Recoded from "Component Part" to "Component Part Kit"
        'Only show for profile 8800
        If Not strUnitType = "Component Part Kit" And (strInteriorCasing = "Colonial - Profile 8802" Or strInteriorCasing = "Ranch - Profile 8800" Or strInteriorCasing.StartsWith("Profile 88") Or strInteriorCasing = "Custom") Then
            blnHasRadius = False
            ' Stops at the first qualifying window, since one is enough.
            For Each aWid In oSMG.WIDs
                If CC_IsRadiusHead(aWid) Then
                    If Not CC_IsFullCircleOval(aWid) Then
                        blnHasRadius = True
                        Exit For
                    End If
                End If
            Next

            If blnHasRadius Then InteriorCasingRadiusOnly.Visible = True
        End If

        ' New conmmand to trap for error 3/1/10
        ValidateCurrentQuestion(InteriorCasingRadiusOnly)

    End Sub
#End Region

#Region "Validate - Custom Interior Casing Wrapping"

    ''' <summary>
    ''' Shows the custom-casing question only when the current interior casing backend value is
    ''' exactly "Custom"; it is never hidden here.
    ''' </summary>
    Private Sub Validate_CustomInteriorCasing(ByVal SourceWrap As AVSAWrapping, ByVal oSMG As SubMullGroup, ByRef CustomInteriorCasing As Question)
        Dim strInteriorCasing As String
        If CustomInteriorCasing Is Nothing Then Exit Sub

        ' 20091216 Per Paradigm Connect Shared Functions
        strInteriorCasing = CommonConstants.GetQuestionCurrentBackEndValue(SourceWrap, "Casing-Jambs-Trim", "Interior Casing/Accessories", True)
        If strInteriorCasing = "Custom" Then CustomInteriorCasing.Visible = True

        ' New conmmand to trap for error 3/1/10
        ValidateCurrentQuestion(CustomInteriorCasing)

    End Sub
#End Region

#Region "Validates - Apply Interior Casing to (Split) Mull Wrapping"

    ''' <summary>
    ''' Evaluates the apply-at-mull question only when the first window is vinyl and the current
    ''' casing is not "None", a profile-88 answer or empty. In that case the question becomes
    ''' visible unless some window is an exterior door, and flags for hiding answers are collected.
    ''' Afterwards, component or lineal bulk parts hide the question, and the removal list always
    ''' gets "Component Back-Order", plus "Yes" and "Yes-At No Charge" when blnTeutonic is set.
    ''' </summary>
    Private Sub Validate_ApplyInteriorCasing(ByVal SourceWrap As AVSAWrapping, ByVal oSMG As SubMullGroup, ByRef ApplyInteriorCasing As Question)
        '4/20/2009 - added "-At No Charge" answer

        Dim blnHasMullCasing, blnHasNoMullCasing As Boolean
        Dim blnTeutonic, blnWindquest, blnExteriorSlidingDoor, blnInternal, blnComponentParts, blnLinealBulkParts, blnPutty, ExteriorCall, blnComponentBackOrder As Boolean
        Dim invalidAnswers As New List(Of String)
        Dim iCounter As Integer
        Dim strInteriorCasing, strSerieName As String
        Dim strModel As Object
        Dim oMull As Mull
        Dim blnMullDetail As Boolean = False


        blnExteriorSlidingDoor = False
        blnInternal = False
        blnComponentParts = False
        blnLinealBulkParts = False
        blnPutty = False
        blnComponentBackOrder = False
        If ApplyInteriorCasing Is Nothing Then Exit Sub
        strInteriorCasing = CommonConstants.GetQuestionCurrentBackEndValue(SourceWrap, "Casing-Jambs-Trim", "Interior Casing/Accessories", True)


        If CC_IsVinyl(oSMG.WIDs(0)) Then
            If Not (strInteriorCasing = "None" Or strInteriorCasing = "Colonial - Profile 8802" Or strInteriorCasing = "Ranch - Profile 8800" Or strInteriorCasing.StartsWith("Profile 88") Or strInteriorCasing = "") Then

                ExteriorCall = False
                blnPutty = False
                blnTeutonic = False
                blnWindquest = False
                blnExteriorSlidingDoor = False
                blnInternal = False

                For iCounter = 0 To oSMG.WIDs.Count - 1

                    strSerieName = oSMG.WIDs(iCounter).SeriesName.ToString

                    If strSerieName = "Windquest Series" Then blnWindquest = True
                    If strSerieName = "Teutonic Series" Then blnTeutonic = True
                    ' strModel is an Object, so with Option Strict Off the comparison below is
                    ' late-bound. The doubled quote stands for one literal quote character.
                    strModel = CommonConstants.GetQuestionCurrentBackEndValue(oSMG.WIDs(iCounter), "Unit", "Model", True)
                    If strModel = "Replacement : 3 1/4"" Frame" Then blnPutty = True
                    If CC_IsExteriorDoor(oSMG.WIDs(iCounter)) Then ExteriorCall = True
                    If CC_IsSlidingDoor(oSMG.WIDs(iCounter)) Then blnExteriorSlidingDoor = True
                    If CC_IsInternal(oSMG.WIDs(iCounter)) Then blnInternal = True
                    If CC_IsComponentParts(oSMG.WIDs(iCounter)) Then blnComponentParts = True
                    If CC_IsLinealBulkParts(oSMG.WIDs(iCounter)) Then blnLinealBulkParts = True
                    If CC_IsAuthComponentBackOrder(oSMG.WIDs(iCounter)) Then blnComponentBackOrder = True
                Next

                ' Decides blnMullDetail. For blnWindquest groups, any real mull counts except a
                ' horizontal one whose selected option is "Standard Mull"; a horizontal mull with
                ' no option selected still counts. For other groups, any real non-horizontal mull
                ' counts.
                If Not oSMG.Mulls Is Nothing Then
                    If oSMG.Mulls.Count > 0 Then
                        For Each oMull In oSMG.Mulls
                            'Options for mull questions at this point
                            'Standard Mull
                            'Mitered Corner
                            'Casing at Mull
                            'No Casing at Mull
                            If oMull.MullType <> MullTypes.None Then
                                If blnWindquest = True Then
                                    If oMull.MullType = MullTypes.Horizontal AndAlso (Not oMull.SelectedMullOption Is Nothing AndAlso oMull.SelectedMullOption.BackendName = "Standard Mull") Then
                                        'do nothing
                                    Else
                                        blnMullDetail = True
                                    End If
                                Else
                                    If oMull.MullType <> MullTypes.Horizontal Then blnMullDetail = True
                                End If
                            End If
                        Next
                    End If
                End If


                ' Queued for removal through ValidateInternalAnswers, so both Yes answers
                ' disappear for these groups.
                If blnTeutonic Then
                    invalidAnswers.Add("Yes")
                    invalidAnswers.Add("Yes-At No Charge")
                End If

                If Not ExteriorCall Then
                    ApplyInteriorCasing.Visible = True
                    ' Even without mull detail, a vinyl bow/bay first window, the
                    ' replacement-frame model, any sliding door or a "Frame Expander" casing
                    ' forces both Yes answers hidden.
                    If (CC_IsVinyl(oSMG.WIDs(0)) And CC_IsBowBay(oSMG.WIDs(0))) Or blnPutty Or blnExteriorSlidingDoor Or strInteriorCasing = "Frame Expander" Then
                        blnMullDetail = True
                    End If
                End If

                ' Non-internal users lose the "Yes-At No Charge" answer below.
                If Not blnInternal Then blnHasNoMullCasing = True

            End If
        End If


        If ApplyInteriorCasing.Visible Then
            If blnHasMullCasing Then
                If Not ApplyInteriorCasing.Answers("No") Is Nothing Then ApplyInteriorCasing.Answers("No").Visible = False
            End If
            If blnHasNoMullCasing Then
                If Not ApplyInteriorCasing.Answers("Yes-At No Charge") Is Nothing Then ApplyInteriorCasing.Answers("Yes-At No Charge").Visible = False
            End If

            ' Mull detail hides both Yes answers, which leaves "No" as the remaining choice.
            If blnMullDetail Then
                If Not ApplyInteriorCasing.Answers("Yes") Is Nothing Then ApplyInteriorCasing.Answers("Yes").Visible = False
                If Not ApplyInteriorCasing.Answers("Yes-At No Charge") Is Nothing Then ApplyInteriorCasing.Answers("Yes-At No Charge").Visible = False
            End If
        End If

        If Not ApplyInteriorCasing Is Nothing Then
            ' Runs after the answer rules, so component or lineal bulk parts hide the question
            ' whatever was decided above.
            If blnComponentParts Or blnLinealBulkParts Then
                ApplyInteriorCasing.Visible = False
            End If
        End If

        ' Added on every path, so "Component Back-Order" is always passed for removal, even when
        ' the vinyl branch was skipped.
        invalidAnswers.Add("Component Back-Order")
        ' Build ICs Internal Casing List - No need to parse on values coming from Access... true/false
        ValidateInternalAnswers(oSMG.WIDs(0), ApplyInteriorCasing, invalidAnswers)

        ValidateCurrentQuestion(ApplyInteriorCasing)

    End Sub
#End Region

#Region "Validate - Modify Interior Casing at Mulls Wrapping"

    ''' <summary>
    ''' Shows the question only when every window is in the named series and not flagged
    ''' complementary, and at least one real mull is something other than a vertical "Mitered
    ''' Corner". It never hides the question.
    ''' </summary>
    Private Sub Validate_ModifyInteriorMullCasing(ByVal SourceWrap As AVSAWrapping, ByVal oSMG As SubMullGroup, ByRef ModifyInteriorMullCasing As Question)
        If ModifyInteriorMullCasing Is Nothing Then Exit Sub

        Dim blnHasMullDetail As Boolean
        Dim blnVistaLuxeOnly As Boolean = False

        ' The first non-matching window sets False and stops the loop, so the flag means every
        ' window matches. An empty list leaves it False.
        For Each aWid As AWindow In oSMG.WIDs
            If aWid.SeriesName = "VistaLuxe Collection" AndAlso Not CC_IsComplementaryProducts(aWid) Then
                blnVistaLuxeOnly = True
            Else
                blnVistaLuxeOnly = False
                Exit For
            End If
        Next

        blnHasMullDetail = False
        If Not oSMG.Mulls Is Nothing AndAlso oSMG.Mulls.Count > 0 Then
            ' Vertical mitered-corner mulls are skipped, and the first other non-None mull sets
            ' the flag. Example: one vertical mitered mull plus one horizontal mull gives True.
            For Each oMull As Mull In oSMG.Mulls
                If oMull.MullType <> MullTypes.None Then
                    If oMull.MullOrientation = MullOrientations.Vertical AndAlso Not oMull.SelectedMullOption Is Nothing AndAlso oMull.SelectedMullOption.BackendName = "Mitered Corner" Then
                        Continue For
                    End If
                    blnHasMullDetail = True
                    Exit For
                End If
            Next
        End If

        If blnVistaLuxeOnly And blnHasMullDetail Then
            ModifyInteriorMullCasing.Visible = True
        End If

        ValidateCurrentQuestion(ModifyInteriorMullCasing)

    End Sub
#End Region

#Region "Validate - Show Mull Info On Drawing Wrapping"

    ''' <summary>
    ''' Shows the drawing question when any window has top or right mulls. The "Interior Mull
    ''' Casing" answer stays available only under the same all-series and mull-detail test used by
    ''' Validate_ModifyInteriorMullCasing, so the two questions agree.
    ''' </summary>
    Private Sub Validate_ShowMullInfoOnDrawing(ByVal SourceWrap As AVSAWrapping, ByVal oSMG As SubMullGroup, ByRef ShowMullInfoOnDrawing As Question)
        If ShowMullInfoOnDrawing Is Nothing Then Exit Sub

        Dim blnHasMulls As Boolean = False
        Dim blnVistaLuxeOnly As Boolean

        For Each aWid As AWindow In oSMG.WIDs
            If aWid.TopMulls.Count > 0 Or aWid.RightMulls.Count > 0 Then
                blnHasMulls = True
            End If
        Next

        blnVistaLuxeOnly = False
        For Each aWid As AWindow In oSMG.WIDs
            If aWid.SeriesName = "VistaLuxe Collection" AndAlso Not CC_IsComplementaryProducts(aWid) Then
                blnVistaLuxeOnly = True
            Else
                blnVistaLuxeOnly = False
                Exit For
            End If
        Next

        If blnHasMulls Then
            ShowMullInfoOnDrawing.Visible = True

            Dim blnHasMullDetail As Boolean = False
            ' The mull scan runs only for groups in which every window is in the series, so any
            ' other group always loses the "Interior Mull Casing" answer.
            If blnVistaLuxeOnly AndAlso Not oSMG.Mulls Is Nothing AndAlso oSMG.Mulls.Count > 0 Then
                For Each oMull As Mull In oSMG.Mulls
                    If oMull.MullType <> MullTypes.None Then
                        If oMull.MullOrientation = MullOrientations.Vertical AndAlso Not oMull.SelectedMullOption Is Nothing AndAlso oMull.SelectedMullOption.BackendName = "Mitered Corner" Then
                            Continue For
                        End If
                        blnHasMullDetail = True
                        Exit For
                    End If
                Next
            End If

            If Not blnHasMullDetail Then
                ShowMullInfoOnDrawing.Answers.SetVisible(False, "Interior Mull Casing")
            End If
        End If

        ValidateCurrentQuestion(ShowMullInfoOnDrawing)

    End Sub
#End Region


End Class
