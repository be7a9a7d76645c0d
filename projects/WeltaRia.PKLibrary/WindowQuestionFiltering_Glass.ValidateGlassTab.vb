Imports WeltaRia

Partial Public Class WindowQuestionFiltering_Glass
    Inherits VSAPKLibrary

#Region "Glass Shape"

    ''' <summary>
    ''' If the unit is not available with glass, every Glass question is hidden; otherwise nothing
    ''' here changes visibility. Both group variables read the same "Glass" group.
    ''' </summary>
    Private Sub ValidateGlassTab(ByVal SourceWindow As AWindow)

        Dim bAllowTab As Boolean = False

        Dim GlassTabGroup As QuestionGroup = SourceWindow.QuestionGroups("Glass")
        Dim GlassGroup As QuestionGroup = SourceWindow.QuestionGroups("Glass")

        'Unit Not Available with Glass
        If CSSharedFunctions.CC_UnitNotAvailableWithGlass(SourceWindow) Then bAllowTab = True

        'Glass Tab Not Needed
        If bAllowTab Then
            If Not GlassTabGroup Is Nothing Then GlassTabGroup.HideAllQuestions()
            ' The second hide runs only when the window has at least one glass entry and the group
            ' was found.
            If SourceWindow.glass.Count <> 0 AndAlso Not GlassGroup Is Nothing Then
                GlassGroup.HideAllQuestions()
            End If
        End If
    End Sub

    ''' <summary>
    ''' This only ever hides questions and never sets Visible = True, so a question stays as it was
    ''' unless a rule below hides it. Any question argument may be Nothing, and every use checks for
    ''' that first.
    ''' </summary>
    Private Sub FilterCustomUnitGlassQuestions(ByVal SourceWindow As AWindow, _
                                              ByRef GlassShape As Question, _
                                              ByRef GlassWidth As Question, _
                                              ByRef GlassHeight As Question, _
                                              ByRef GlassShortSide As Question, _
                                              ByRef GlassHeadLength As Question, _
                                              ByRef GlassRadius As Question, _
                                              ByRef GlassMinorRadius As Question, _
                                              ByRef GlassMajorRadius As Question, _
                                              ByRef RoofPitchEntry As Question, _
                                              ByRef RoofPitchRise As Question, _
                                              ByRef RoofPitchRun As Question, _
                                              ByRef Facing As Question)

        Dim prodGroup As Window
        Dim glassGroup As QuestionGroup
        Dim numGlassPieces As String
        Dim sGlassShape As String
        Dim sGlassThickness As String
        Dim bIsCustomUnit As Boolean
        Dim bIsOtherShape As Boolean
        Dim bIsStdAloneCptGlass As Boolean
        Dim bIsVistaLuxeAL As Boolean


        'Find the parent window
        prodGroup = SourceWindow
        ' Product-level answers are read from the topmost window, while Glass Shape and Glass
        ' Thickness are read from SourceWindow itself.
        Do Until prodGroup.ParentWindow Is Nothing
            prodGroup = prodGroup.ParentWindow
        Loop

        'Return if Glass group is not defined.
        glassGroup = prodGroup.QuestionGroups("Glass")
        ' With no Glass group on the topmost window, no question is hidden.
        If glassGroup Is Nothing Then
            Exit Sub
        End If

        Dim nPieces As Integer = 0

        'Determine if the unit is a custom unit
        'Number of pieces
        numGlassPieces = CSSharedFunctions.GetQuestionCurrentBackEndValue(prodGroup, "Item Information", "Number of Pieces of Glass Required", True, "")
        ' CInt rounds to the nearest whole number and sends halves to the even one, so 2.5 becomes
        ' 2 and 0.5 becomes 0. A result of 0 hides every question below, just as an empty answer
        ' does.
        nPieces = CInt(CommonConstants.Frac2Num(numGlassPieces))
        'Custom unit
        bIsCustomUnit = CSSharedFunctions.CC_IsCustomUnit(prodGroup)
        'Other Shape
        bIsOtherShape = CSSharedFunctions.CC_IsOtherShape(prodGroup)
        'VLADH
        bIsVistaLuxeAL = CSSharedFunctions.CC_IsVistaLuxeAL(prodGroup)
        'Stand alone component part glass
        bIsStdAloneCptGlass = CSSharedFunctions.CC_IsStandAloneComponentPartsGlass(prodGroup)

        'Do we check the custom unit conditions?
        sGlassShape = "    "
        ' For non-custom units the shape stays four spaces, which equals no shape name and
        ' contains none. Other-shape, custom-panel and VLADH units therefore lose every
        ' shape-specific question but keep shape, width and height.
        If bIsCustomUnit Then
            'Yes, obtain the glass shape
            sGlassShape = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Glass", "Glass Shape", True, "")
        End If

        'Obtain questions with glass thickness
        sGlassThickness = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Glass", "Glass Thickness", True, "")

        'Obtain product style
        Dim sUnitPanelStyle As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(prodGroup, "Unit", "Panel Style", True, "")

        'Check if:
        'CustomUnit Or otherShape Or custom panel with glass Or VLADH
        '      And
        'Number of pieces <> 0 and not empty
        'Show/hide question is custom unit
        If (bIsCustomUnit Or bIsOtherShape Or sUnitPanelStyle = "Custom Panel Style w/ Glass" Or bIsVistaLuxeAL) And Not (nPieces = 0 Or numGlassPieces = "") Then
            'Filter questions
            'Process all component questions (except shape question)
            'Short side
            If Not (sGlassShape = "Segment" Or sGlassShape = "Quarter Segment" Or sGlassShape = "Half Circle" Or sGlassShape = "Quarter Circle" Or _
                sGlassShape = "Elliptical" Or sGlassShape = "Gothic" Or sGlassShape = "Pentoid" Or _
                sGlassShape = "Trapezoid" Or sGlassShape.Contains("Clipped Corner")) And Not GlassShortSide Is Nothing Then
                ' Short side stays visible only for the listed exact shape names or any shape
                ' containing "Clipped Corner".
                GlassShortSide.Visible = False
            End If
            'Head Length
            If Not sGlassShape.Contains("Clipped Corner") And Not GlassHeadLength Is Nothing Then
                ' Head length is kept only when the shape contains "Clipped Corner".
                GlassHeadLength.Visible = False
            End If
            'Radius
            If Not (sGlassShape.Contains("Segment") Or sGlassShape.Contains("Quarter Segment") Or sGlassShape.Contains("Half Circle") Or _
                sGlassShape.Contains("Quarter Circle") Or sGlassShape.Contains("Gothic") Or sGlassShape = "Full Circle") And Not GlassRadius Is Nothing Then
                ' These are substring tests, so "Segment" also matches "Quarter Segment". "Full
                ' Circle" must match exactly.
                GlassRadius.Visible = False
            End If
            'Radius - Minor/Major
            If Not (sGlassShape.Contains("Elliptical") Or sGlassShape = "Oval") Then
                ' Minor and major radius go together. They are kept only for shapes containing
                ' "Elliptical" or equal to "Oval".
                If Not GlassMinorRadius Is Nothing Then GlassMinorRadius.Visible = False
                If Not GlassMajorRadius Is Nothing Then GlassMajorRadius.Visible = False
            End If
            'Roof Pitch entry flags
            If Not (sGlassShape = "Pentoid" Or sGlassShape = "Trapezoid" Or _
                sGlassShape = "Right Triangle" Or sGlassShape = "Isosceles Triangle" Or _
                sGlassShape.Contains("Clipped Corner")) Then
                ' The roof pitch entry is hidden only for shapes without a roof pitch. Rise and
                ' run are then handled from the entry answer for every shape.
                If Not RoofPitchEntry Is Nothing Then RoofPitchEntry.Visible = False
            End If
            'When the pitch entry is Yes, then we need to check the custom pitch values
            Dim sRoofPitchEntry As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(prodGroup, "Glass", "Roof Pitch Entry", True, "")
            ' The compare is exact and case-sensitive, so an empty answer also hides rise and
            ' run.
            If sRoofPitchEntry <> "Yes" Then
                'Hide the rise and run controls
                If Not RoofPitchRise Is Nothing Then RoofPitchRise.Visible = False
                If Not RoofPitchRun Is Nothing Then RoofPitchRun.Visible = False
            End If
            'Facing question
            If Not (sGlassShape.Contains("Quarter Segment") Or sGlassShape.Contains("Quarter Circle") Or _
                    sGlassShape = "Trapezoid" Or sGlassShape = "Right Triangle" Or sGlassShape = "Clipped Corner") Then
                ' Facing is kept for the exact name "Clipped Corner" only. Other clipped-corner
                ' variants that keep short side and head length lose Facing here.
                If Not Facing Is Nothing Then Facing.Visible = False
            End If
            'Hide component questions, otherwise.
        Else
            'Hide unnecessary questions
            'Glass shape
            If Not GlassShape Is Nothing Then GlassShape.Visible = False
            'Glass Width / Height
            If Not GlassWidth Is Nothing Then GlassWidth.Visible = False
            ' When the unit does not qualify or has no pieces of glass, every shape question is
            ' hidden, including shape, width and height.
            If Not GlassHeight Is Nothing Then GlassHeight.Visible = False
            'Glass other shape parameters
            If Not GlassShortSide Is Nothing Then GlassShortSide.Visible = False
            If Not GlassHeadLength Is Nothing Then GlassHeadLength.Visible = False
            If Not GlassRadius Is Nothing Then GlassRadius.Visible = False
            If Not GlassMinorRadius Is Nothing Then GlassMinorRadius.Visible = False
            If Not GlassMajorRadius Is Nothing Then GlassMajorRadius.Visible = False
            'Roof Pitch Entry flag and parameters
            If Not RoofPitchEntry Is Nothing Then RoofPitchEntry.Visible = False
            If Not RoofPitchRise Is Nothing Then RoofPitchRise.Visible = False
            If Not RoofPitchRun Is Nothing Then RoofPitchRun.Visible = False
            'Facing
            If Not Facing Is Nothing Then Facing.Visible = False
        End If
    End Sub

#End Region

#Region "Include Fixed Glass"

    ''' <summary>
    ''' This can only show the question and never hides it. All four conditions must hold: Frame
    ''' Only, on the dev server, Latitude or Windquest, and single hung or single slider.
    ''' </summary>
    Private Sub FilterIncludeFixedGlass(ByVal SourceWindow As AWindow, _
                                       ByRef IncludeFixedGlass As Question)
        If IncludeFixedGlass Is Nothing Then Exit Sub

        Dim prodGroup As Window
        Dim sUnitType As String
        Dim bIsSingleHung As Boolean
        Dim bIsSingleSlider As Boolean
        Dim bIsLatitude As Boolean
        Dim bIsWindquest As Boolean
        Dim bIsOnDevServer As Boolean

        'Find the parent window
        prodGroup = SourceWindow
        Do Until prodGroup.ParentWindow Is Nothing
            prodGroup = prodGroup.ParentWindow
        Loop

        'Get the current Unit Type answer
        sUnitType = CSSharedFunctions.GetQuestionCurrentBackEndValue(prodGroup, "Unit", "Unit Type", True, "")

        'Single hung?
        bIsSingleHung = CSSharedFunctions.CC_IsSingleHung(prodGroup)

        'SingleSlider
        bIsSingleSlider = CSSharedFunctions.CC_IsSingleSlider(prodGroup)

        'Latitude brand
        bIsLatitude = CSSharedFunctions.CC_IsLatitude(prodGroup)

        'Windquest
        bIsWindquest = CSSharedFunctions.CC_IsWindquest(prodGroup)

        'Device server
        bIsOnDevServer = CSSharedFunctions.CC_IsUserOnDevServer(prodGroup)

        'Display conditions:
        'frame only
        'latitude or windquest
        'singlehung or single slider
        If sUnitType = "Frame Only" And bIsOnDevServer And (bIsLatitude Or bIsWindquest) And (bIsSingleHung Or bIsSingleSlider) Then
            IncludeFixedGlass.Visible = True
        End If
    End Sub

#End Region

#Region "Ship Glass Loose"
    Private Sub FilterShipGlassLoose(ByVal SourceWindow As AWindow, _
                                     ByRef ShipGlassLoose As Question)

        If ShipGlassLoose Is Nothing Then
            Exit Sub
        End If


        'Local variables
        Dim ProdGroup As Window
        Dim sUnitType As String
        Dim sGlassType As String
        Dim sTFInstallation As String
        Dim sPTACLouver As String

        Dim bIs4500 As Boolean
        Dim bIs4500Fixed As Boolean
        Dim bIsForgent As Boolean
        Dim bCompBackOrder As Boolean
        Dim bIsTiltDoor As Boolean
        Dim bIsFSC As Boolean
        Dim bIsOnDevServer As Boolean

        ' Stays 0 when there is no windowset or no "Number of Panels Wide" question. 0 matches
        ' neither 3 nor 4, so the tilt door rule then does not apply.
        Dim iPanelPositions As Single

        ' Answer names passed to ValidateInternalAnswers. "Component Back-Order" is always added
        ' last, and "No" appears twice when a 4500 FSC door is also Forgent.
        Dim ValidAnswers As New System.Collections.Generic.List(Of String)

        'Obtain parent window
        ProdGroup = SourceWindow
        Do Until ProdGroup.ParentWindow Is Nothing
            ProdGroup = ProdGroup.ParentWindow
        Loop

        'Obtain the unit type
        sUnitType = CSSharedFunctions.GetQuestionCurrentBackEndValue(ProdGroup, "Unit", "Unit Type", True, "")
        'Obtain glass type
        sGlassType = CSSharedFunctions.GetQuestionCurrentBackEndValue(ProdGroup, "Glass", "Glass", True, "")
        'Obtain Install at through frame
        sTFInstallation = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow.ParentWrapping, "Casing-Jambs-Trim", "Installation Method", True, "")
        'PTACLouver
        sPTACLouver = CSSharedFunctions.GetQuestionCurrentBackEndValue(ProdGroup, "PTAC", "PTAC Louver", True, "")

        'Booleans for filtering
        'Device server
        bIsOnDevServer = CSSharedFunctions.CC_IsUserOnDevServer(ProdGroup)
        'Component Back-Order
        bCompBackOrder = CSSharedFunctions.CC_IsAuthComponentBackOrder(ProdGroup)
        'Single 4500
        bIs4500 = CSSharedFunctions.CC_Is4500(ProdGroup)
        'Single fixed 4500
        bIs4500Fixed = CSSharedFunctions.CC_Is4500Fixed(ProdGroup)
        'Forgent
        bIsForgent = CSSharedFunctions.CC_IsForgent(ProdGroup)
        'Tilt Door
        bIsTiltDoor = CSSharedFunctions.CC_IsTiltSlideDoor(ProdGroup)
        'FSC Sliding door
        bIsFSC = CSSharedFunctions.CC_IsFSCSlidingDoor(ProdGroup)

        'Obtain number of panels wide
        If Not SourceWindow.ParentWindowset Is Nothing AndAlso Not SourceWindow.ParentWindowset.LayoutQuestions.Item("Number of Panels Wide") Is Nothing Then
            iPanelPositions = SourceWindow.ParentWindowset.LayoutQuestions.Item("Number of Panels Wide").CurrentFloatValue
        End If

        'Filtering conditions
        ' Show when: unit type is complete unit, mull kit or sash only,
        '            with glass and without PTAC louver
        If ((sUnitType = "Complete Unit" Or sUnitType = "Mull Kit" Or sUnitType = "Sash Only") And sGlassType <> "No Glass" And (sPTACLouver = "No" Or sPTACLouver = "")) Then
            ' The question is only ever shown here, never hidden, so other unit types keep
            ' whatever visibility they already had.
            ShipGlassLoose.Visible = True
        End If

        'Adjust answers
        'through frame installation for 4500 Fixed,
        'Tilt door 3 or 4 panels wide
        If (sTFInstallation = "Through Frame" And bIs4500Fixed) Or (bIsTiltDoor And (iPanelPositions = 3 Or iPanelPositions = 4)) Then
            ' Hiding "No" leaves "Yes" as the choice for through-frame 4500 Fixed units and for
            ' tilt doors 3 or 4 panels wide.
            If Not ShipGlassLoose.Answers.Item("No") Is Nothing Then
                ShipGlassLoose.Answers.Item("No").Visible = False
            End If
        End If

        ' Single  4500 FSC sliding door
        If bIs4500 And bIsFSC Then
            'Prune further the answer list
            ValidAnswers.Add("No")
            ' For a 4500 FSC sliding door "Yes" is hidden. If the tilt or through-frame rule above
            ' also hid "No", neither remains visible.
            If Not ShipGlassLoose.Answers.Item("Yes") Is Nothing Then
                ShipGlassLoose.Answers.Item("Yes").Visible = False
            End If
        End If

        'Glass Question can be completed by forgent units
        If bIsForgent Then
            ValidAnswers.Add("Yes")
            ValidAnswers.Add("No")
        End If

        'Not available to dealers until Order Stream available
        'Adjust answer list block:
        ValidAnswers.Add("Component Back-Order")

        'Validate answers
        CSSharedFunctions.ValidateInternalAnswers(SourceWindow, ShipGlassLoose, ValidAnswers)

    End Sub

    ''' <summary>
    ''' Nothing runs unless all four questions exist, including the validation calls at the end.
    ''' </summary>
    Private Sub FilterShipGlassLooseApproval(ByRef SourceWindow As AWindow, _
                                             ByRef ShipGlassLooseApproval As Question, _
                                             ByRef ShipGlassLooseApprovedBy As Question, _
                                             ByRef ShipGlassLooseApprovedByNotes As Question, _
                                             ByRef ShipGlassLooseListAddon As Question)
        'Local variables
        Dim ShipGlassLooseValue As String
        Dim ShipGlassLooseApprovalValue As String
        Dim OtherUser As String

        'Exit conditions
        If ShipGlassLooseApproval Is Nothing Then Exit Sub
        If ShipGlassLooseApprovedBy Is Nothing Then Exit Sub
        If ShipGlassLooseApprovedByNotes Is Nothing Then Exit Sub
        If ShipGlassLooseListAddon Is Nothing Then Exit Sub

        'Obtain the answer
        ShipGlassLooseValue = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Glass", "Ship Glass Loose", True, "")
        'The validation should only occur when Yes is the answer selected
        'Order Stream change - Component Back Order
        If ShipGlassLooseValue = "Yes" Or ShipGlassLooseValue = "Component Back-Order" Then
            'Internal Validation
            If CSSharedFunctions.CC_IsInternal(SourceWindow) Then
                'Need to validate the approval field
                ShipGlassLooseApproval.Visible = True
                ' Internal users answer the ship-loose approval. Other users see only the result
                ' of that answer.
                ShipGlassLooseApprovalValue = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Glass", "Ship Glass Loose Approval", True, "")
                If Not ShipGlassLooseApprovedBy Is Nothing Then
                    'For the Approved by field
                    OtherUser = ShipGlassLooseApprovedBy.CurrentStringValue
                    ' The stamp is written only while the field is empty, so running this again
                    ' keeps the first user and time. "No" clears it, so answering Yes again stamps
                    ' the current user and time.
                    If ShipGlassLooseApprovalValue = "Yes" Then
                        'Make the question visible, but components cannot be changed
                        ShipGlassLooseApprovedBy.Visible = True
                        ShipGlassLooseApprovedBy.Locked = True
                        ' The approved-by field is set Locked True with CommonLocked LockFalse,
                        ' while the notes below get the opposite pair. This keeps the stamp fixed
                        ' and leaves the notes editable.
                        ShipGlassLooseApprovedBy.CommonLocked = CommonLock.LockFalse
                        'And prepopulate the field
                        If OtherUser = "" Then
                            ShipGlassLooseApprovedBy.CurrentStringValue = _
                                CSSharedFunctions.CustomString("ReturnUserTimeStamp", SourceWindow.ParentCommon, SourceWindow)
                        End If
                        'For the Approved by notes field
                        ShipGlassLooseApprovedByNotes.Visible = True
                        ShipGlassLooseApprovedByNotes.Locked = False
                        ShipGlassLooseApprovedByNotes.CommonLocked = CommonLock.LockTrue
                        'For the Approved by Addon question
                        ShipGlassLooseListAddon.Visible = True
                    ElseIf ShipGlassLooseApprovalValue = "No" Then
                        ShipGlassLooseApprovedBy.CurrentStringValue = ""
                    End If 'ShipGlassLooseApprovalValue = "Yes"
                End If 'Not ShipGlassLooseApprovedBy Is Nothing
            Else 'If CSSharedFunctions.CC_IsInternal(SourceWindow) Then
                ' Non-internal users see both fields locked, and only when the ship-loose approval
                ' is "Yes".
                If CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Glass", "Ship Glass Loose Approval", False, "") = "Yes" Then
                    ShipGlassLooseApprovedBy.Visible = True
                    ShipGlassLooseApprovedBy.Locked = True
                    ShipGlassLooseApprovedBy.CommonLocked = CommonLock.LockFalse
                    ShipGlassLooseApprovedByNotes.Visible = True
                    ShipGlassLooseApprovedByNotes.Locked = True
                    ShipGlassLooseApprovedByNotes.CommonLocked = CommonLock.LockFalse
                End If
            End If 'If CSSharedFunctions.CC_IsInternal(SourceWindow) Then
        End If 'If ShipGlassLooseValue = "Yes" Then
        ' Validation runs on every path, including when Ship Glass Loose is neither "Yes" nor
        ' "Component Back-Order" and nothing was shown.
        ValidateCurrentQuestion(ShipGlassLooseApproval, Nothing)
        ValidateCurrentQuestion(ShipGlassLooseApprovedBy, Nothing)
        ValidateCurrentQuestion(ShipGlassLooseApprovedByNotes, Nothing)
        ValidateCurrentQuestion(ShipGlassLooseListAddon, Nothing)

    End Sub
#End Region

End Class
