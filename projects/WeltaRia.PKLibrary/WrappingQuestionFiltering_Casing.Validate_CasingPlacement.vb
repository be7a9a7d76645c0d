' Decides which casing-related questions and answers are shown for a mulled group of units: casing
' placement, back bevel, back priming of casing and frame, back band and custom back band. Each
' routine reads the chosen exterior casing from the source wrapping and other answers from the
' group's first unit, scans the units for type flags, then turns question or answer visibility on
' or off. Each routine returns at once when its question is Nothing. Otherwise it ends with
' ValidateCurrentQuestion, so validation always sees the final visibility.
Imports System.Math
Imports TormeVex
Imports ZALDETIA.Language
Imports WeltaRia
Imports WeltaRia.PKLibrary.MullHelpers
Imports System.Collections.Generic


Partial Public Class WrappingQuestionFiltering_Casing
    Inherits VSAPKLibrary

#Region "Casing"

    ''' <summary>
    ''' Picks a placement code from the series, the casing answer and the unit flags. It then shows
    ''' only the answers that the attribute lookup approves for that code. Answers that may be
    ''' defaulted without display are collected in slNoDisplayDefaults and passed to
    ''' ValidateInternalAnswers.
    ''' </summary>
    Private Sub Validate_CasingPlacement(ByVal SourceWrap As AVSAWrapping, ByVal oSMG As SubMullGroup, ByVal strSeries As String, ByRef CasingPlacement As Question)

        ' With no question there is nothing to show, and both final validation calls are skipped
        ' as well.
        If CasingPlacement Is Nothing Then Return

        ' Stays empty for other series and for the CP1, CP4 and CP5 outcomes; only CP2 and CP3 add
        ' an entry.
        Dim slNoDisplayDefaults As New List(Of String)

        ' Only these two series get placement logic. Any other series falls straight through to
        ' the final validation with visibility untouched.
        If strSeries = "Ultra Series" Or strSeries = "VistaLuxe Collection" Then

            Dim bAnyExteriorDoors As Boolean = False
            Dim bAnyRegularShapes As Boolean = False
            Dim bAnyOctagonOrFullCircles As Boolean = False
            Dim bAnyComonentParts As Boolean = False
            Dim bAnyLinealBulkParts As Boolean = False
            Dim bAnyFSCExteriorDoors As Boolean = False
            Dim bAnyFSCSlidingDoors As Boolean = False
            Dim bAnyFSCSlidingDoorTransom As Boolean = False
            Dim bAnyFSCSwingingDoorTransoms As Boolean = False


            ' The exterior casing answer comes from the wrapping, not from a unit; an empty result
            ' is treated below the same as No Casing.
            Dim strCasing As String = CSSharedFunctions.GetQuestionCurrentBackEndValue _
                (CType(SourceWrap, VSAWrapping), "Casing-Jambs-Trim", "Exterior Casing/Accessories", True, "")


                ' One pass over every unit. Each flag is set when at least one unit matches and is
                ' never reset, so a single match anywhere decides. With no units, every flag stays
                ' False.
                For Each oTempWindow As Window In oSMG.WIDs
                    ' Exterior, sliding and folding doors, and windows with a floor sill, all
                    ' count as door-like here. VB Or evaluates every operand, so each helper runs
                    ' for each unit.
                    If (CSSharedFunctions.CC_IsExteriorDoor(oTempWindow) = True) Or _
                            (CSSharedFunctions.CC_IsSlidingDoor(oTempWindow) = True) Or _
                            (CSSharedFunctions.CC_IsFoldingDoorOrWindow(oTempWindow) = True) Or _
                            (CSSharedFunctions.CC_IsWindowWithFloorSill(oTempWindow)) Then
                        bAnyExteriorDoors = True
                    End If
                    If (CSSharedFunctions.CC_IsFSCExteriorDoor(oTempWindow) = True) Then
                        bAnyFSCExteriorDoors = True
                    End If
                    If (CSSharedFunctions.CC_IsFSCSwingingDoorTransom(oTempWindow) = True) Then
                        bAnyFSCSwingingDoorTransoms = True
                    End If
                    If (CSSharedFunctions.CC_IsFSCSlidingDoor(oTempWindow) = True) Then
                        bAnyFSCSlidingDoors = True
                    End If
                    If (CSSharedFunctions.CC_IsFSCSlidingDoorTransom(oTempWindow) = True) Then
                        bAnyFSCSlidingDoorTransom = True
                    End If

                    ' Set when any unit is not rectangular; below, this sends the choice to CP3 or
                    ' CP4.
                    If CSSharedFunctions.CC_IsRectangle(oTempWindow) = False Then bAnyRegularShapes = True

                    If (CSSharedFunctions.CC_IsFullCircleOval(oTempWindow)) Or (CSSharedFunctions.CC_IsOctagon(oTempWindow)) Then
                        bAnyOctagonOrFullCircles = True
                    End If

                    If (CSSharedFunctions.CC_IsComponentPartsExtCasing(oTempWindow)) Then
                        bAnyComonentParts = True
                    End If

                    If CSSharedFunctions.CC_IsLinealBulkParts(oTempWindow) Then
                        bAnyLinealBulkParts = True
                    End If

                Next


            ' An octagon, a full circle or lineal bulk parts anywhere in the group skips placement
            ' entirely. The question keeps its current visibility and only goes through
            ' validation.
            If bAnyOctagonOrFullCircles = False And bAnyLinealBulkParts = False Then


                ' Placement logic only applies when an actual casing has been chosen.
                If strCasing <> "No Casing" And strCasing <> "" Then

                            Dim strCasingPlacementAnswer As String
                            strCasingPlacementAnswer = ""

                    ' Tests run in order: series, then FSC units, then stucco casing or shapes,
                    ' then plain casing. Example: the series checked first with a plain casing,
                    ' rectangular units and one sliding door gives CP1. Without the door, it gives
                    ' CP2.
                    If strSeries = "VistaLuxe Collection" Then
                        If bAnyExteriorDoors = False Then
                            strCasingPlacementAnswer = "CP5"
                        Else
                            If bAnyExteriorDoors = True Then
                                strCasingPlacementAnswer = "CP4"
                            End If
                        End If
                    ElseIf strSeries = "Ultra Series" And (bAnyFSCExteriorDoors = True Or bAnyFSCSlidingDoors = True Or bAnyFSCSlidingDoorTransom = True Or bAnyFSCSwingingDoorTransoms = True) Then
                        ' Any FSC door or transom in the group overrides the casing type and shape
                        ' checks below.
                        strCasingPlacementAnswer = "CP4"
                    Else
                        ' Stucco casing or a non-rectangular unit leads to CP3 when there are no
                        ' door-like units, or to CP4 when there are.
                        If strCasing = "Stucco Casing (B8329)" Or bAnyRegularShapes = True Then
                            If bAnyExteriorDoors = False Then
                                strCasingPlacementAnswer = "CP3"
                                ' Head, Sides, and Sill may be defaulted without display only for
                                ' the no-door outcomes, CP3 here and CP2 below.
                                slNoDisplayDefaults.Add("Head, Sides, and Sill")
                            ElseIf bAnyExteriorDoors = True Then
                                strCasingPlacementAnswer = "CP4"
                            End If
                                
                        Else
                            If bAnyExteriorDoors = True Then
                                strCasingPlacementAnswer = "CP1"
                            Else
                                strCasingPlacementAnswer = "CP2"
                                slNoDisplayDefaults.Add("Head, Sides, and Sill")
                            End If
                        End If
                    End If




                    ' Shows the question, hides every answer, then re-enables only the approved
                    ' ones. An answer the lookup does not approve therefore stays hidden.
                    CasingPlacement.Visible = True
                    CasingPlacement.HideAllAnswers()

                    For Each oAnswer As Answer In CasingPlacement.Answers
                        Dim strBEAns As String

                        ' The lookup is keyed on the first unit, the placement code and each
                        ' answer's backend name. Only the exact string True makes the answer
                        ' visible.
                        strBEAns = CommonConstants.PK_LookupAttribute(oSMG.WIDs(0), "305", strCasingPlacementAnswer, oAnswer.BackendName, "-")

                        If strBEAns = "True" Then
                            oAnswer.Visible = True
                        End If

                    Next
                    
                            
                            Dim strWhichPiece As String
                            ' Which Piece is read from the first unit only, while the component
                            ' flag may come from any unit in the group.
                            strWhichPiece = CSSharedFunctions.GetQuestionCurrentBackEndValue(oSMG.WIDs(0), "Unit", "Which Piece", True, "")

                    ' Component parts with a head piece hide both no-head-casing answers again.
                    ' This must stay after the lookup loop, or the loop would re-show them.
                    If bAnyComonentParts = True And strWhichPiece = "Head" Then
                        CasingPlacement.Answers.SetVisible(False, "No Head Casing - Sides Only")
                        CasingPlacement.Answers.SetVisible(False, "No Head Casing - Sides and Sill")
                    End If
                End If

            End If
        End If

        'Final Internal Answer Validation 
        CSSharedFunctions.ValidateInternalAnswers(oSMG.WIDs(0), CasingPlacement, slNoDisplayDefaults)
        ' Runs last, so the question is validated with the visibility and defaults settled above.
        ValidateCurrentQuestion(CasingPlacement, Nothing, Nothing)

    End Sub

    ''' <summary>
    ''' For one series, shows the back bevel question when a casing is chosen. It hides the question
    ''' again for component-part sills unless casing covers all four sides. In other series, a
    ''' brickmould casing narrows the answers to No.
    ''' </summary>
    Private Sub Validate_BackBevelQuestion(ByVal SourceWrap As AVSAWrapping, ByVal oSMG As SubMullGroup, ByVal strSeries As String, ByRef BackBevel As Question)

        If BackBevel Is Nothing Then Return

        Dim strCasing As String = CSSharedFunctions.GetQuestionCurrentBackEndValue _
        (CType(SourceWrap, VSAWrapping), "Casing-Jambs-Trim", "Exterior Casing/Accessories", True, "")

        Dim bAnyComonentParts As Boolean = False

        ' Only this series can make the question visible here. Other series can only reach the
        ' brickmould branch.
        If strSeries = "Heritage Series" Then
            If strCasing <> "No Casing" And strCasing <> "" Then
                BackBevel.Visible = True
            End If

            ' Only an exact Yes to casing on all four sides keeps the question visible for
            ' component sills.
            Dim strCasingOption As String = CSSharedFunctions.GetQuestionCurrentBackEndValue _
                (CType(SourceWrap, VSAWrapping), "Casing-Jambs-Trim", "Casing All 4 Sides", True, "")

            Dim strSashMaterial As String = ""
            Dim strWhichPiece As String = ""


            ' Sets the component flag if any unit in the group is a component-parts exterior
            ' casing.
            For nCount = 0 To oSMG.WIDs.Count - 1
                strSashMaterial = CSSharedFunctions.GetQuestionCurrentBackEndValue(oSMG.WIDs(nCount), "Unit", "Sash Material", True, "")
                If CSSharedFunctions.CC_IsComponentPartsExtCasing(CType(oSMG.WIDs(nCount), Window)) Then
                    bAnyComonentParts = True
                End If
            Next nCount

            strWhichPiece = CSSharedFunctions.GetQuestionCurrentBackEndValue(oSMG.WIDs(0), "Unit", "Which Piece", True, "")

            ' Example: a component part is present, the first unit is the Sill piece and
            ' four-sided casing is No. The visibility set above is turned back off.
            If bAnyComonentParts = True And strWhichPiece = "Sill" And strCasingOption <> "Yes" Then
                BackBevel.Visible = False

            End If


        ElseIf strCasing = "WP180 Brickmould" Then
            ' Narrows the answers to No without changing whether the question itself is visible.
            BackBevel.HideAllAnswers()
            BackBevel.Answers.SetVisible(True, "No")

        End If

        'Final Internal Answer Validation 
        ValidateCurrentQuestion(BackBevel, Nothing, Nothing)

    End Sub

    ''' <summary>
    ''' Shows the back-prime casing question only for certain unit types, one series, a chosen
    ''' casing and a primed frame finish. It then trims the answers to suit that finish.
    ''' </summary>
    Private Sub Validate_BackPrimeCasingQuestion( _
        ByVal SourceWrap As AVSAWrapping, _
        ByVal oSMG As SubMullGroup, _
        ByVal Casing As Question, _
        ByVal strSeries As String, _
        ByRef BackPrimeCasing As Question)

        If BackPrimeCasing Is Nothing Then Return

        Dim strCasing As String = CSSharedFunctions.GetQuestionCurrentBackEndValue _
            (CType(SourceWrap, VSAWrapping), "Casing-Jambs-Trim", "Exterior Casing/Accessories", True, "")

        ' Frame finish and unit type come from the first unit, so the group must hold at least one
        ' unit.
        Dim strFrameFinish As String = CSSharedFunctions.GetQuestionCurrentBackEndValue _
            (oSMG.WIDs(0), "Species-Finish-Color", "Exterior Frame Finish", True, "")
        Dim strUnitType As String = CSSharedFunctions.GetQuestionCurrentBackEndValue _
            (oSMG.WIDs(0), "Unit", "Unit Type", True, "")

        Dim bAnyDevServer As Boolean = False
        Dim bAnyTestServer As Boolean = False

        For nCount = 0 To oSMG.WIDs.Count - 1
            If CSSharedFunctions.CC_IsUserOnDevServer(oSMG.WIDs(nCount)) Then
                bAnyDevServer = True
            End If
            If CSSharedFunctions.CC_IsUserOnTestServer(oSMG.WIDs(nCount)) Then
                bAnyTestServer = True

            End If
        Next nCount

        ' Only these three unit types continue; any other type goes straight to validation.
        If strUnitType = "Complete Unit" Or strUnitType = "Mull Kit" Or strUnitType = "Frame Only" Then


            If strSeries = "Heritage Series" Then
                If strCasing <> "No Casing" And strCasing <> "" Then
                    ' Only these three finishes make the question visible; any other finish leaves
                    ' it as it was.
                    If strFrameFinish = "Primed Latex" Or strFrameFinish = "KP2 Primed" Or strFrameFinish = "K-Kron2" Then

                        BackPrimeCasing.Visible = True

                        If strFrameFinish = "Primed Latex" Then
                            BackPrimeCasing.Answers.SetVisible(False, "KP2 Primed")
                        End If
                        If strFrameFinish = "KP2 Primed" Then
                            BackPrimeCasing.Answers.SetVisible(False, "Primed Latex")
                        End If
                        ' Hides every answer first, then shows two, so the only choices left are
                        ' KP2 Primed and No.
                        If strFrameFinish = "K-Kron2" Then
                            BackPrimeCasing.HideAllAnswers()
                            BackPrimeCasing.Answers.SetVisible(True, "KP2 Primed")
                            BackPrimeCasing.Answers.SetVisible(True, "No")

                        End If

                    End If
                End If
            End If
        End If

        'Final Internal Answer Validation 
        ValidateCurrentQuestion(BackPrimeCasing, Nothing, Nothing)

    End Sub


    ''' <summary>
    ''' Shows the back-prime frame question for certain unit types in two cases: a primed finish in
    ''' one series, or the other series with no lift-and-slide or multi-slide unit. Otherwise, in
    ''' that other series, FSC door units hide both primer answers.
    ''' </summary>
    Private Sub Validate_BackPrimeFrameQuestion( _
        ByVal SourceWrap As AVSAWrapping, _
        ByVal oSMG As SubMullGroup, _
        ByVal Casing As Question, _
        ByVal strSeries As String, _
        ByRef BackPrimeFrame As Question)

        If BackPrimeFrame Is Nothing Then Return

        Dim strCasing As String = CSSharedFunctions.GetQuestionCurrentBackEndValue _
            (CType(SourceWrap, VSAWrapping), "Casing-Jambs-Trim", "Exterior Casing/Accessories", True, "")

        Dim strFrameFinish As String = CSSharedFunctions.GetQuestionCurrentBackEndValue _
            (oSMG.WIDs(0), "Species-Finish-Color", "Exterior Frame Finish", True, "")
        Dim strUnitType As String = CSSharedFunctions.GetQuestionCurrentBackEndValue _
            (oSMG.WIDs(0), "Unit", "Unit Type", True, "")

        Dim bAnyFSCExteriorDoors As Boolean = False
        Dim bAnyFSCSlidingDoors As Boolean = False
        Dim bAnyFSCSlidingDoorTransom As Boolean = False
        Dim bAnyFSCSwingingDoorTransom As Boolean = False
        Dim bAnyLandS As Boolean = False
        Dim bAnyMultiSlide As Boolean = False
        Dim bAnyDevServer As Boolean = False
        Dim bAnyTestServer As Boolean = False

        ' One pass over every unit; each type flag is set if any unit matches.
        For nCount = 0 To oSMG.WIDs.Count - 1
            If CSSharedFunctions.CC_IsUserOnDevServer(oSMG.WIDs(nCount)) Then
                bAnyDevServer = True
            End If
            If CSSharedFunctions.CC_IsUserOnTestServer(oSMG.WIDs(nCount)) Then
                bAnyTestServer = True

            End If
            If CSSharedFunctions.CC_IsLiftandSlide(oSMG.WIDs(nCount)) Then
                bAnyLandS = True
            End If
            If CSSharedFunctions.CC_IsMultiSlide(oSMG.WIDs(nCount)) Then
                bAnyMultiSlide = True
            End If
            If CSSharedFunctions.CC_IsFSCExteriorDoor(oSMG.WIDs(nCount)) Then
                bAnyFSCExteriorDoors = True
            End If
            If CSSharedFunctions.CC_IsFSCSwingingDoorTransom(oSMG.WIDs(nCount)) Then
                bAnyFSCSwingingDoorTransom = True
            End If
            If CSSharedFunctions.CC_IsFSCSlidingDoor(oSMG.WIDs(nCount)) Then
                bAnyFSCSlidingDoors = True
            End If
            If CSSharedFunctions.CC_IsFSCSlidingDoorTransom(oSMG.WIDs(nCount)) Then
                bAnyFSCSlidingDoorTransom = True
            End If

        Next nCount


        If strUnitType = "Complete Unit" Or strUnitType = "Mull Kit" Or strUnitType = "Frame Only" Then
            ' And binds tighter than Or in VB, so this reads as two cases. The first is the series
            ' checked first with a primed finish. The second is the other series where neither
            ' lift-and-slide nor multi-slide is present. Example: the other series with no sliding
            ' systems shows the question whatever the finish.
            If strSeries = "Heritage Series" And (strFrameFinish = "Primed Latex" Or strFrameFinish = "KP2 Primed" Or strFrameFinish = "K-Kron2") Or _
                strSeries = "Ultra Series" And (bAnyLandS = True Or bAnyMultiSlide = True) = False Then

                BackPrimeFrame.Visible = True

                If strFrameFinish = "Primed Latex" Then
                    BackPrimeFrame.Answers.SetVisible(False, "KP2 Primed")
                End If
                ' KP2 Primed or K-Kron2 hides the latex answer. Other finishes that reach here
                ' through the second case keep both primer answers.
                If strFrameFinish = "KP2 Primed" Or strFrameFinish = "K-Kron2" Then
                    BackPrimeFrame.Answers.SetVisible(False, "Primed Latex")
                End If


            Else

                ' This series reaches here only when a lift-and-slide or multi-slide unit exists.
                ' Then any FSC door or transom hides both primer answers, but the question is not
                ' made visible.
                If strSeries = "Ultra Series" Then
                    If bAnyFSCExteriorDoors = True Or bAnyFSCSwingingDoorTransom = True Or bAnyFSCSlidingDoors = True Or bAnyFSCSlidingDoorTransom = True Then
                        BackPrimeFrame.Answers.SetVisible(False, "Primed Latex")
                        BackPrimeFrame.Answers.SetVisible(False, "KP2 Primed")
                    End If

                End If
            End If

        End If

        'Final Internal Answer Validation 
        ValidateCurrentQuestion(BackPrimeFrame, Nothing, Nothing)

    End Sub

    ''' <summary>
    ''' Shows the back band question in either of two series when one of the listed casings is
    ''' chosen. It then hides answers according to that casing and sets help images for one series.
    ''' </summary>
    Private Sub Validate_BackBandQuestion( _
        ByVal SourceWrap As AVSAWrapping, _
        ByVal oSMG As SubMullGroup, _
        ByVal Casing As Question, _
        ByVal strSeries As String, _
        ByRef BackBand As Question)

        If BackBand Is Nothing Then Return

        Dim strCasing As String = CSSharedFunctions.GetQuestionCurrentBackEndValue _
            (CType(SourceWrap, VSAWrapping), "Casing-Jambs-Trim", "Exterior Casing/Accessories", True, "")

        If strSeries = "Heritage Series" Or strSeries = "Ultra Series" Then
            ' Casings not in this list leave the question's visibility unchanged.
            Select Case strCasing
                Case "Special Width Flat Casing", _
                "Specify Flat Casing Width per Side", _
                "1 15/16"" Flat Casing", _
                "3 1/2"" Flat Casing", _
                "4"" Flat Casing", _
                "5 1/2"" Flat Casing", _
                "3 1/2"" Brickmould", _
                "3 1/2"" Mitered Flat Casing (Profile Varies)", _
                "2"" Mitered Flat Casing (B860/BU924)", _
                "3 1/2"" Beaded Casing (BU917)", _
                "3 1/2"" Flat Casing (BU922)", _
                "2"" Beaded Casing", _
                "3 1/2"" Beaded Casing", _
                "Custom Casing"

                BackBand.Visible = True
                
                ' Only one of the two Yes answers stays available: the BU917 beaded casing keeps
                ' the narrow one, and every other listed casing keeps plain Yes.
                If strCasing = "3 1/2"" Beaded Casing (BU917)" Then
                    BackBand.Answers.SetVisible(False, "Yes")
                Else
                    BackBand.Answers.SetVisible(False, "Yes, Narrow (BU905)")
                End If
                
                ' This casing also loses No, so together with the step above, plain Yes is its
                ' only Yes or No choice left.
                If strCasing = "3 1/2"" Mitered Flat Casing (Profile Varies)" Then
                    BackBand.Answers.SetVisible(False, "No")
                End If

            End Select
        End If

        ' For one series, help images are set on the Yes and No answers on every call, whatever
        ' the casing or visibility.
        For Each oAnswer As Answer In BackBand.Answers
            If strSeries = "Ultra Series" Then
                If oAnswer.BackendName = "Yes" Then
                    oAnswer.HelpImage = "QA\Milenix\Images\Casing\B823.jpg"
                ElseIf oAnswer.BackendName = "No" Then
                    oAnswer.HelpImage = "QA\Milenix\Images\General\ghostbuster.gif"
                End If
            End If

        Next

        ValidateCurrentQuestion(BackBand, Nothing, Nothing)

    End Sub

    ''' <summary>
    ''' Shows the custom back band question only when the wrapping's back band answer is Custom Back
    ''' Band. Otherwise visibility is left alone before validation.
    ''' </summary>
    Private Sub Validate_CustomBackBand(ByVal SourceWrap As AVSAWrapping, ByVal oSMG As SubMullGroup, ByRef CustomBackBand As Question)

        If CustomBackBand Is Nothing Then Return

        ' Reads the back band from the wrapping, so this routine never indexes the group's units.
        Dim strBackBand As String = CSSharedFunctions.GetQuestionCurrentBackEndValue _
            (CType(SourceWrap, VSAWrapping), "Casing-Jambs-Trim", "Back Band", True, "")

        If strBackBand = "Custom Back Band" Then

            CustomBackBand.Visible = True

        End If

        'Final Internal Answer Validation 
        ValidateCurrentQuestion(CustomBackBand, Nothing, Nothing)

    End Sub

#End Region

End Class
