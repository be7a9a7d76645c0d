' Narrows the panel thickness question for one window unit. It reads the unit's current backend
' answers and product-type flags once, then applies a chain of rules that hide the whole question,
' hide single thickness answers, or force a current answer. Later rules act on what earlier ones
' left, so a later visibility assignment can overrule an earlier one, and the current-answer swap
' only sees answers hidden before it. After validation it walks every window in the parent group
' and copies the first non-empty frame thickness onto the other windows' Panel Thickness
' questions, locking them.
Imports TormeVex
Imports ZALDETIA.DataAccessInterface
Imports ZALDETIA.Interface
Imports WeltaRia
Imports ZALDETIA.User
Imports ZALDETIA.WindowClassLibrary

Partial Public Class WindowQuestionFiltering_Unit
    Inherits VSAPKLibrary

#Region "Filtering"

    ''' <summary>
    ''' Returns at once for a null question. Every later step changes the passed question in place
    ''' (visibility, answers, current answer), and the final loop can also change Panel Thickness
    ''' questions on other windows in the same group.
    ''' </summary>
    Private Sub FilterPanelThickness(ByVal SourceWindow As AWindow, ByRef PanelThickness As Question)

        If PanelThickness Is Nothing Then
            Exit Sub
        End If

        Dim bIs4500 As Boolean
        Dim bIsClassic As Boolean
        Dim bIsExtDoor As Boolean
        Dim bIsFoldDoor As Boolean
        Dim bIsFSCExtDoor As Boolean
        Dim bIsFSCSwingTransDoor As Boolean
        Dim bIsFSCSlideDoor As Boolean
        Dim bIsSlideTransDoor As Boolean
        Dim bIsSwingTransDoor As Boolean
        Dim bIsSlideDoor As Boolean
        Dim bIsMultiSlide As Boolean
        Dim bIsPivot As Boolean
        Dim bIsHeritage As Boolean
        Dim bIsUltra As Boolean
        Dim bIsVinyl As Boolean
        Dim bIsVistaLuxe As Boolean
        Dim bIsVistaLuxeAL As Boolean
        Dim bIsVivante As Boolean

        ' Collects answer names that are hidden through ValidateInternalAnswers at the end rather
        ' than directly; only the Accent Plus / Accent 2.0 branch adds to it.
        Dim sValuesToHide As New List(Of String)

        'cache all the answers we filter on
        Dim sGroupName As String
        Dim sFrameStyle As String
        Dim sOperation As String
        Dim sFrameType As String
        Dim sSashMaterial As String
        Dim sDoorType As String
        Dim sSidelite As String

        'get the front end answers for use at the end
        sGroupName = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Unit Type", True)
        ' These backend values are compared only against literal strings below, so a spelling
        ' change in the answer data silently turns a rule off.
        sSidelite = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Sidelite Operation", True)

        sFrameStyle = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Frame Style", True)
        sOperation = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Operation", True)
        sFrameType = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Frame Type", True)
        sSashMaterial = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Sash Material", True)
        sDoorType = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Model", True)

        'cache window booleans that we have to test against
        bIs4500 = CC_Is4500(SourceWindow)
        bIsUltra = CC_IsUltra(SourceWindow)
        bIsHeritage = CC_IsHeritage(SourceWindow)
        bIsVivante = CC_IsVivante(SourceWindow)
        bIsVistaLuxe = CC_IsVistaLuxe(SourceWindow)
        bIsVistaLuxeAL = CC_IsVistaLuxeAL(SourceWindow)
        bIsSwingTransDoor = CC_IsSwingingDoorTransom(SourceWindow)
        bIsExtDoor = CC_IsExteriorDoor(SourceWindow)
        bIsFSCExtDoor = CC_IsFSCExteriorDoor(SourceWindow)
        bIsFSCSwingTransDoor = CC_IsFSCSwingingDoorTransom(SourceWindow)
        bIsMultiSlide = CC_IsMultiSlide(SourceWindow)
        bIsFoldDoor = CC_IsFoldingDoorOrWindow(SourceWindow)
        bIsSlideDoor = CC_IsSlidingDoor(SourceWindow)
        bIsSlideTransDoor = CC_IsSlidingDoorTransom(SourceWindow)
        bIsFSCSlideDoor = CC_IsFSCSlidingDoor(SourceWindow)
        bIsPivot = CC_IsPivotDoor(SourceWindow)
        bIsClassic = CC_IsClassic(SourceWindow)
        bIsVinyl = CC_IsVinyl(SourceWindow)

        Dim bIsGlazingBead As Boolean = CC_IsComponentPartsGlazingBead(SourceWindow)

        Dim bIsComplementaryProduct As Boolean = CC_IsComplementaryProducts(SourceWindow)
        ' Key passed to the lookup table once all answers have been hidden; an empty key means no
        ' answer is shown again.
        Dim sValuesToShow As String = ""


        ''#1
        If (bIsSlideDoor And bIsVinyl) Or bIsVistaLuxeAL Then
            'HIDE ALL ANSWER PER IA0371
            PanelThickness.HideAllAnswers()
            'HIDE THE QUESTION
            PanelThickness.Visible = False
            ' Leaving here skips the later validation and the group-wide locking, so neither runs
            ' for vinyl sliding doors or VistaLuxeAL units.
            Exit Sub
        End If

        'hide all answers on units for all folds and wallstar
        'IA 322
        If SourceWindow.SeriesName.Contains("Advantage") Or bIsVistaLuxe And (bIsSwingTransDoor Or bIsExtDoor) Or ((bIsClassic) _
        Or (sSashMaterial = "Fiberglass") Or (sSashMaterial.Contains("Steel"))) And (bIsExtDoor) _
        Or (bIsVivante And bIsExtDoor) Then
            ' VB binds And before Or, so this branch is entered for Advantage series, for
            ' VistaLuxe swing transoms or exterior doors, for exterior doors that are Classic,
            ' fiberglass or steel, and for Vivante exterior doors.
            sValuesToShow = ""
            'IA0310
            If Not CC_IsInteriorCasedOpening(SourceWindow) Then
                ' Sets a starting key from the model. The checks after this overwrite it, so the
                ' last match wins: a Classic, fiberglass or steel key beats Vivante, which beats
                ' VistaLuxe, which beats the model key. For example, a Vivante exterior door with
                ' fiberglass sash ends with "134".
                Select Case sDoorType
                    Case "Flush"
                        If CC_IsInteriorByPassDoor(SourceWindow) Then
                            sValuesToShow = "8H"
                        Else
                            'SHOW ALL
                            sValuesToShow = "ALL"
                        End If
                    Case "Rustic"
                        sValuesToShow = "8C"
                    Case Else
                        sValuesToShow = "TC1"
                End Select
            End If

            ' Makes the question visible again here; later rules in this method can still hide it.
            If bIsVistaLuxe And (bIsSwingTransDoor Or bIsExtDoor) Then
                PanelThickness.Visible = True
                'IA0311
                If bIsComplementaryProduct Then
                    sValuesToShow = "VLCOMP"
                Else
                    sValuesToShow = "VL"
                End If
            End If

            If bIsVivante And bIsExtDoor Then
                sValuesToShow = "Vivante"
            End If

            If bIsClassic Or (sSashMaterial = "Fiberglass") Or (sSashMaterial.Contains("Steel")) Then
                PanelThickness.Visible = True
                sValuesToShow = "134"
            End If

            ' Clears every answer first, so only answers the lookup marks as shown survive; the
            ' question's own visibility is not touched here.
            PanelThickness.HideAllAnswers()
            If sValuesToShow <> "" Then
                'SHOW THE PANEL THICKNESS WE CREATED WE ARENT ARE STARTING WITH THEM ALL UP....
                Dim PanelThicknessAnswer As Answer
                For Each PanelThicknessAnswer In PanelThickness.Answers
                    Dim sTrueFalse As String
                    ' The lookup result is a string, and only the exact text "True" shows the
                    ' answer; any other result leaves it hidden.
                    sTrueFalse = CommonConstants.PK_LookupAttribute(SourceWindow, "174", sValuesToShow, PanelThicknessAnswer.BackendName, "-")
                    If sTrueFalse = "True" Then
                        PanelThicknessAnswer.Visible = True
                    End If
                Next
            End If
        End If

        ' Hides the question on swinging door transoms that are Classic, or Heritage/Ultra
        ' transoms whose model is not one of the three "Match ... Profile" choices.
        If bIsSwingTransDoor And (bIsClassic Or (sDoorType <> "Match Traditional Profile" And sDoorType <> "Match Outswing Door Profile" And sDoorType <> "Match Inswing Door Profile" And (bIsHeritage Or bIsUltra))) Then
            If PanelThickness IsNot Nothing Then
                PanelThickness.Visible = False
            End If
        End If

        'PER IA 0372 STREAMLINE SCREENS
        If bIs4500 Then

            If PanelThickness IsNot Nothing Then
                PanelThickness.Visible = False
            End If
        End If

        'PER IA 0372 STREAMLINE SCREENS
        If sFrameType = "Direct Set" Then
            If PanelThickness IsNot Nothing Then
                PanelThickness.Visible = False
            End If
        End If

        'Per VISTALUXE
        If (sDoorType = "Viewport") And bIsSlideDoor Or bIsUltra And ((bIsFSCExtDoor) Or (bIsFSCSlideDoor)) Then
            ' And binds before Or, so 2 1/4 is removed for Viewport sliding doors, and for Ultra
            ' units that are FSC exterior or FSC sliding doors.
            PanelThickness.Answers.SetVisible(False, "2 1/4""")
        End If

        'IA0372
        If bIsSlideTransDoor Then
            ' Sliding door transoms keep the question only when they match the sliding door
            ' profile.
            If sDoorType <> "Match Sliding Door Profile" Then
                If PanelThickness IsNot Nothing Then
                    PanelThickness.Visible = False
                End If
            End If
        End If

        'IA321,322
        'Vistaluxe keeps 2 1/8 panel thickness unless fold, slider or pivot.
        If bIsVistaLuxe And Not (bIsMultiSlide Or bIsFoldDoor Or bIsSlideDoor Or bIsSlideTransDoor Or bIsPivot) Then
        Else
            ' The Then branch is empty, so 2 1/8 stays only on VistaLuxe units that are not
            ' multi-slide, folding, sliding, sliding transom or pivot; every other unit loses it.
            PanelThickness.Answers.SetVisible(False, "2 1/8""")
        End If

        'PER IA0078 PANEL THICKNESS IS OPTIONAL FOR NON BASE
        'Panel thickness should be shown for Outswing Fixed Window for Accents, Accents 2.0, and Accent Plus.
        'IA325-SET AS A LOCKED to (2 1/8) PANEL WHEN ACCENT/PLUS/5700/3100(X2) TYPES
        'IA329 only if OUTSWING and FIXED
        'IA0495 Traditions
        If bIsVistaLuxe And (sOperation = "Outswing" Or sOperation = "Inswing" And sSidelite = "Fixed - Direct Set") Then
            ' Entered for VistaLuxe outswing units, or inswing units whose sidelite is "Fixed -
            ' Direct Set", since And binds before Or.
            If sFrameStyle = "Accent" Then
                PanelThickness.Answers.SetVisible(False, "2 1/8""")
            ElseIf sFrameStyle = "Flush" Then
                PanelThickness.Answers.SetVisible(False, "1 3/4""")
            ElseIf ((sFrameStyle = "Accent Plus") Or (sFrameStyle = "Accent 2.0")) And bIsComplementaryProduct = False Then
                ' This case is queued in sValuesToHide rather than hidden here; for outswing units
                ' the next rule also hides it directly.
                sValuesToHide.Add("1 3/4""")
            End If
        End If

        ' IA0604 Vista Complete Fiberglass window panel depths
        If bIsVistaLuxe And sOperation = "Outswing" And ((sFrameStyle = "Accent Plus") Or (sFrameStyle = "Accent 2.0")) And bIsComplementaryProduct = False Then
            PanelThickness.Answers.SetVisible(False, "1 3/4""")
        End If


        'IA0005
        If ((PanelThickness Is Nothing = False) And ((sGroupName <> "Complete Unit") And (sGroupName <> "Mull Kit") _
            And (sGroupName <> "Sash Only") And (sGroupName <> "Astragal Only") And (sGroupName <> "Sill Only") _
            And (sGroupName <> "Glass Only") And (sGroupName <> "Grille Only") And (bIsGlazingBead = False))) Then
            'hide panel thickness because it should be locked somewhere else
            PanelThickness.Visible = False
        End If

        'IA 327
        'ONLY SHOW 2-3/4 DOOR PANELS FOR PIVOT DOOR
        If bIsPivot AndAlso Not bIsVistaLuxeAL Then
            'HIDE 1 3/4" AND 2 1/4" THICKNESS ANSWER
            PanelThickness.Answers.SetVisible(False, "1 3/4""")
            ' Pivot units lose 1 3/4 and 2 1/4; every other unit loses 2 3/4.
            PanelThickness.Answers.SetVisible(False, "2 1/4""")
        Else
            'no 2 3/4 thickness unless pivot
            PanelThickness.Answers.SetVisible(False, "2 3/4""")
        End If


        'IA331
        If Not PanelThickness.CurrentAnswer Is Nothing Then
            ' When the chosen answer has just been hidden and its partner is still visible, the
            ' choice moves to the partner. For example, a sliding door whose current answer is 2
            ' 1/8 loses that answer earlier, so with 2 1/4 still visible it becomes 2 1/4; if both
            ' are hidden nothing changes here.
            Dim V1A1 As Answer
            Dim V2A1 As Answer

            V1A1 = PanelThickness.Answers.Item("2 1/8""")
            V2A1 = PanelThickness.Answers.Item("2 1/4""")
            If Not V1A1 Is Nothing AndAlso Not V2A1 Is Nothing Then
                If (PanelThickness.CurrentAnswer Is V1A1) AndAlso Not V1A1.Visible AndAlso V2A1.Visible Then
                    PanelThickness.CurrentAnswer = V2A1
                ElseIf (PanelThickness.CurrentAnswer Is V2A1) AndAlso Not V2A1.Visible AndAlso V1A1.Visible Then
                    PanelThickness.CurrentAnswer = V1A1
                End If
            End If
        End If

        If PanelThickness IsNot Nothing Then
            ' Forces the answer from the myQ questions: 2 1/4 when the door thickness answer
            ' contains it, or when that answer is empty and the construction mentions "Extruded";
            ' 1 3/4 otherwise. AnsweredBy marks the value as set by the filter.
            If CC_IsCGImyQ(SourceWindow) Then
                Dim sTypeofVentSystem As String = GetQuestionCurrentBackEndValue(SourceWindow, "myQ Pet Portal Site Verification", "Door Thickness", True)
                Dim sDoorConstruction As String = GetQuestionCurrentBackEndValue(SourceWindow, "myQ Pet Portal", "Please select a door panel construction", True)
                If sTypeofVentSystem.Contains("2 1/4""") Or (sTypeofVentSystem = "" And sDoorConstruction.Contains("Extruded")) Then
                    PanelThickness.SetCurrentAnswer("2 1/4""")
                Else
                    PanelThickness.SetCurrentAnswer("1 3/4""")
                End If
                PanelThickness.AnsweredBy = AnsweredBy.Filter
            End If
        End If

        'add wallstar questions that are hidden also
        CSSharedFunctions.ValidateInternalAnswers(SourceWindow, PanelThickness, sValuesToHide)

        ' Runs after every visibility and answer change above, so it judges the final state of the
        ' question.
        ValidateCurrentQuestion(PanelThickness, SourceWindow)

        'REQ V-310
        'We want to display the Panel Thickness set based on the alpha sort on the unit grid level
        'Meaning that the door with the higher alpha number should have the last unit's value
        'AND that value should lock on all the doors above it.
        'THIS code locks that door.
        Dim sUnitThickness As String = ""
        ' Visits the windows in WindowSets order, then Windows order, so the first window met with
        ' a non-empty "Frame Thickness" becomes the source, whatever its position in the unit
        ' grid. Windows met before it are left untouched. For example, with A empty, B at 2 1/4
        ' and C after it, A is untouched, B's question gets CommonLocked Locked, and C's question
        ' is set to 2 1/4 and system-locked.
        If Not SourceWindow.ParentWindowset Is Nothing Then
            Dim oParentWindowGroup As WindowGroup = SourceWindow.ParentWindowset.ParentWindowGroup
            If Not oParentWindowGroup Is Nothing Then
                For Each oSet As Windowset In SourceWindow.ParentWindowset.ParentWindowGroup.WindowSets
                    For Each oWindow As Window In oSet.Windows
                        Dim sCurrentThickness As String
                        sCurrentThickness = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Frame Thickness", True)
                        ' Once the source value is found, every later window goes to the ElseIf
                        ' branch; the source window's own answer is not changed.
                        If sUnitThickness = "" Then
                            If sCurrentThickness <> "" Then
                                sUnitThickness = sCurrentThickness
                                If oWindow.QuestionGroups("Unit").Questions("Panel Thickness") IsNot Nothing Then
                                    oWindow.QuestionGroups("Unit").Questions("Panel Thickness").CommonLocked = CommonLock.Locked
                                End If
                            End If
                        ElseIf sUnitThickness <> "" Then
                            ' AllStat windows and windows whose Panel Thickness question is hidden
                            ' keep their own value and lock state.
                            If CC_IsAllStat(oWindow) = False Then
                                If oWindow.QuestionGroups("Unit").Questions("Panel Thickness") IsNot Nothing Then
                                    If oWindow.QuestionGroups("Unit").Questions("Panel Thickness").Visible = True Then
                                        oWindow.QuestionGroups("Unit").Questions("Panel Thickness").SetCurrentAnswer(sUnitThickness)
                                        ' Sets both the plain Locked flag and the common lock
                                        ' state, which differs from the Locked value given to the
                                        ' source window.
                                        oWindow.QuestionGroups("Unit").Questions("Panel Thickness").Locked = True
                                        oWindow.QuestionGroups("Unit").Questions("Panel Thickness").CommonLocked = CommonLock.SystemLocked
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            End If
        End If

    End Sub
#End Region

End Class
