Imports WeltaRia
Imports TormeVex

Partial Public Class WindowQuestionFiltering_Hardware_Accessories
    Inherits VSAPKLibrary

#Region "Filter - AdditionalDoorHandleColor"
    Private Sub Filter_AdditionalDoorHandleColor(ByVal SourceWindow As AWindow, ByRef AdditionalDoorHandleColor As Question, ByRef HardwareColor As Question)
        If AdditionalDoorHandleColor Is Nothing Then Exit Sub
        If HardwareColor Is Nothing Then Exit Sub

        'Declare and set variables
        Dim AdditionalHandleSet As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Hardware-Accessories", "Additional Handle Set(s) to Split Int/Ext Look", True)
        Dim HandleType As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Hardware-Accessories", "Door Handle Type", True)
        Dim HardwareColorValue As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Hardware-Accessories", "Hardware Color", True)
        Dim bolSameHandleType As Boolean = False
        Dim strAdditionalHandleType As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Hardware-Accessories", "Additional Door Handle Type", True)
        Dim strTypeOfHandle As String = strAdditionalHandleType
        Dim strVisible As String = ""

        ' The question is made visible only when the additional handle set is "Yes". Otherwise its
        ' visibility is not changed here.
        If AdditionalHandleSet = "Yes" Then
            AdditionalDoorHandleColor.Visible = True
            If strTypeOfHandle <> "" And HardwareColor IsNot Nothing Then
                ' All answers start hidden, and only those for which table "121" returns "True"
                ' for this handle type reappear. An empty additional handle type leaves answer
                ' visibility as it was.
                AdditionalDoorHandleColor.HideAllAnswers()
                For Each AnswerInList As Answer In AdditionalDoorHandleColor.Answers
                    strVisible = CommonConstants.PK_LookupAttribute(SourceWindow, "121", strTypeOfHandle, AnswerInList.BackendName)
                    If strVisible = "True" Then
                        AnswerInList.Visible = True
                    End If
                Next
            End If

            ' When the additional handle is the same type as the main handle, the main hardware
            ' colour is removed from the additional colour list, so the set gives a split
            ' interior/exterior look.
            If strAdditionalHandleType = HandleType Then bolSameHandleType = True

            Dim lst1 As New List(Of String)
            If bolSameHandleType Then
                For Each answerInList As Answer In AdditionalDoorHandleColor.Answers
                    If answerInList.Visible Then lst1.Add(answerInList.ToString)
                Next

                ' Only answers still visible after the lookup are candidates. Each is compared by
                ' its ToString text against the back-end value of Hardware Color.
                For Each strColor As String In lst1
                    If HardwareColorValue = strColor Then AdditionalDoorHandleColor.Answers.SetVisible(False, strColor)
                Next
            End If
        End If
        ValidateCurrentQuestion(AdditionalDoorHandleColor, SourceWindow)
    End Sub
#End Region

#Region "Filter - Window Escutcheon Plate - "

    Private Sub Filter_WindowHandleTypeAndEschutcheon(ByVal SourceWindow As AWindow, ByRef WindowHandleType As Question, ByRef WindowEscutcheonPlate As Question)
        If WindowHandleType Is Nothing Or WindowEscutcheonPlate Is Nothing Then Exit Sub
        Dim IsVivante As Boolean = CSSharedFunctions.CC_IsVivante(SourceWindow)
        Dim IsVistaLuxeAL As Boolean = CSSharedFunctions.CC_IsVistaLuxeAL(SourceWindow)
        Dim strUnitType As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Unit Type", True)
        Dim strModel As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Model", True)
        Dim HandleTypeTable As String = ""

        Dim lst As New List(Of String)

        ' Vivante is tested first, so it takes VV1 even if the VistaLuxe AL check would also
        ' match. Crank Out VistaLuxe AL units get no table, and their answers are left untouched.
        If IsVivante And (strUnitType = "Complete Unit" Or strUnitType = "Mull Kit") Then
            HandleTypeTable = "VV1"
        ElseIf IsVistaLuxeAL And (strUnitType = "Complete Unit" Or strUnitType = "Mull Kit") And strModel <> "Crank Out" Then
            HandleTypeTable = "VLAL1"
        End If


        If HandleTypeTable <> "" Then
            WindowHandleType.Visible = True
            WindowHandleType.HideAllAnswers()
            For Each AnswerInList As Answer In WindowHandleType.Answers
                Dim strVisible As String = CommonConstants.PK_LookupAttribute(SourceWindow, "132", HandleTypeTable, AnswerInList.BackendName)
                If strVisible = "True" Then
                    AnswerInList.Visible = True
                End If
                ' Purity names are collected whether or not the lookup shows them. They are passed
                ' to ValidateInternalAnswers below. With no table the list stays empty.
                If AnswerInList.DisplayName.Contains("Purity") Then
                    lst.Add(AnswerInList.DisplayName.ToString)
                End If
            Next
        End If
        ''Orders have arrived at the distribution center where Purity & select products have been incorrectly
        '' identified as a Purity design color.  This will allow the standard color selection to cover this as in these cases it is most likely
        '' that the hardware has been incorrectly identified to the manufacturing facility.
        If CSSharedFunctions.QATranslate_IsTranslateAllowed(SourceWindow, 43) Then
            ' The answer is marked as default before validation runs, so validation sees the
            ' changed AnsweredBy.
            If IsVistaLuxeAL Then
                If Not WindowHandleType.CurrentAnswer Is Nothing AndAlso WindowHandleType.CurrentAnswerBackendName = "Purity - Design" Then
                    WindowHandleType.AnsweredBy = AnsweredBy.DEFAULT_CONFIG
                End If
            End If
        End If

        ' Internal answers are validated before the current answer of the same question.
        CSSharedFunctions.ValidateInternalAnswers(SourceWindow, WindowHandleType, lst)
        ValidateCurrentQuestion(WindowHandleType, SourceWindow)

        If IsVivante Then

            ' The handle type is read again after validation, so the escutcheon follows the answer
            ' that survived the filtering above.
            Dim strwindowhandletype As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Hardware-Accessories", "Window Handle Type", True)

            ' Contains also matches longer guts-only answers that start with this text. The
            ' escutcheon is only toggled for Vivante, and other lines keep their visibility.
            If strwindowhandletype.Contains("No Handle - Guts Only") Then
                WindowEscutcheonPlate.Visible = False
            Else
                WindowEscutcheonPlate.Visible = True
            End If

        End If

        ValidateCurrentQuestion(WindowEscutcheonPlate)

    End Sub

#End Region

#Region "Filter - Include Hardware Kit"
    ''' <summary>
    ''' The kit question is considered only for folding doors or windows.
    ''' </summary>
    Private Sub Filter_IncludeFoldingHardwareKit(ByVal SourceWindow As AWindow, ByRef IncludeFoldingHardwareKit As Question)
        If IncludeFoldingHardwareKit Is Nothing Then Exit Sub
        Dim CC_IsFoldingDoorOrWindow As Boolean = CSSharedFunctions.CC_IsFoldingDoorOrWindow(SourceWindow)

        If CC_IsFoldingDoorOrWindow Then
            Dim strunittype As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Unit Type", True)
            Dim strsubunittype As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Sub Unit Type", True)
            Dim strStatPanel As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Stationary Panels", True)

            ' Units with stationary panels never show the kit.
            If strStatPanel <> "Yes" And (strunittype = "Frame Only" Or strunittype = "Sash Only") Then
                IncludeFoldingHardwareKit.Visible = True
                ' And binds tighter than Or here, so this reads as Frame Only, or Sash Only with a
                ' Sub Unit Type other than "All" or empty. Because the check above already
                ' requires Frame Only or Sash Only, a frame-only unit always loses the "Yes
                ' (Hinges/Hangers/Pivots/Aligners)" answer.
                If strunittype = "Frame Only" Or strunittype = "Sash Only" And (strsubunittype <> "All" And strsubunittype <> "") Then
                    IncludeFoldingHardwareKit.Answers.SetVisible(False, "Yes (Hinges/Hangers/Pivots/Aligners)")
                End If
            End If
        End If
        ValidateCurrentQuestion(IncludeFoldingHardwareKit)
    End Sub
#End Region

#Region "Filter - Hardware Color Package"
    ''Revised answer hiding with no current answer, to be consistant with PK_post_answer question overrides
    '' in regard to if the answer on any page of the question gets hidden set it away from the hidden answer immediately.
    Private Sub Filter_HardwareColorPackage(ByVal SourceWindow As AWindow, ByRef HardwareColorPackage As Question)
        If HardwareColorPackage Is Nothing Then Exit Sub
        Dim bolIsVistaLuxeAL As Boolean = CSSharedFunctions.CC_IsVistaLuxeAL(SourceWindow)
        Dim bolIsFolding As Boolean = CSSharedFunctions.CC_IsFoldingDoorOrWindow(SourceWindow)
        Dim bolIsComponentPartsHardware As Boolean = CSSharedFunctions.CC_IsComponentPartsHardware(SourceWindow)
        Dim strUnitType As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Unit Type", True)
        Dim strStatPanels As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Stationary Panels", True)
        Dim strComponentPart As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Component Part", True)
        Dim strVisible As String = ""

        ' Folding complete units and mull kits without stationary panels show the package, except
        ' VistaLuxe AL.
        If strStatPanels <> "Yes" AndAlso bolIsFolding AndAlso (strUnitType = "Complete Unit" OrElse strUnitType = "Mull Kit") AndAlso Not bolIsVistaLuxeAL Then
            HardwareColorPackage.Visible = True
        End If

        If bolIsComponentPartsHardware AndAlso bolIsFolding Then
            If HardwareColorPackage IsNot Nothing Then
                ' Table "295" is keyed by the component part with "-" as the second key. Any part
                ' whose name contains "Hanger" also shows the package, whatever the table returns.
                strVisible = CommonConstants.PK_LookupAttribute(SourceWindow, "295", strComponentPart, "-")
                If strVisible = "True" Then
                    HardwareColorPackage.Visible = True
                ElseIf strComponentPart.Contains("Hanger") Then
                    HardwareColorPackage.Visible = True
                End If
            End If
        End If

        ''Hide the Chrome answer
        ''Bug 26139 - do not allow Chrome color to flow from an order
        If HardwareColorPackage.Answers("Chrome") IsNot Nothing Then HardwareColorPackage.Answers("Chrome").Visible = False
        ' A current Chrome answer is moved to "Specify Colors" before validation, so the hidden
        ' answer does not stay selected.
        If HardwareColorPackage.CurrentAnswer IsNot Nothing Then
            If HardwareColorPackage.CurrentAnswerBackendName = "Chrome" Then
                If Not HardwareColorPackage.Answers("Chrome") Is Nothing Then HardwareColorPackage.CurrentAnswer = HardwareColorPackage.Answers("Specify Colors")
            End If
        End If

        ValidateCurrentQuestion(HardwareColorPackage)
    End Sub
#End Region

#Region "Filter Half Cylinder Question - SP"
    Private Sub Filter_HalfCylinderQuestion(ByVal SourceWindow As AWindow, ByRef HalfCylinder As Question)
        If HalfCylinder Is Nothing Then Exit Sub
        Dim DoorHardware As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Hardware-Accessories", "Door Hardware", True)
        Dim HandleType As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Hardware-Accessories", "Door Handle Type", True)
        Dim IsFrenchHinged As Boolean = CSSharedFunctions.CC_IsFrenchHinged(SourceWindow)
        Dim IsExteriorDoor As Boolean = CSSharedFunctions.CC_IsExteriorDoor(SourceWindow)
        Dim IsVinyl As Boolean = CSSharedFunctions.CC_IsVinyl(SourceWindow)
        ' strLineOperation holds the Unit Type answer and strUnitType holds the Sub Unit Type
        ' answer. The conditions below use them that way.
        Dim strLineOperation As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Unit Type", True)
        Dim strUnitType As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Sub Unit Type", True)
        Dim strFactoryware As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Factory Install Into Another Line", True)
        Dim strOperation As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Operation", True)
        Dim strHinging As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Hinging", True)
        Dim strPerformanceDoorRating As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Performance", "Performance", True)
        Dim IsUltra As Boolean = CSSharedFunctions.CC_IsUltra(SourceWindow)
        ' Table "287" is keyed by hinging, sub unit type and operation. Its "Inactive" result lets
        ' a factory-installed partial unit through below.
        Dim strAL As String = CommonConstants.PK_LookupAttribute(SourceWindow, "287", strHinging, strUnitType, strOperation)

        ' The half cylinder shows only when every nested condition holds: a complete, mull or sash
        ' unit, French hinged, a multi-point lock, a handle other than the guts-only types, an
        ' exterior door, and not vinyl.
        If strLineOperation = "Complete Unit" Or strLineOperation = "Mull Kit" Or strLineOperation = "Sash Only" Then
            ' A partial sub unit qualifies only when it is factory installed into another line and
            ' the lookup says "Inactive".
            If strUnitType = "All" Or (strUnitType <> "All" And strFactoryware = "Yes" And strAL = "Inactive") Then
                If IsFrenchHinged Then
                    If DoorHardware = "Multi-Point Lock" Then
                        If HandleType <> "No Handle - Guts Only" Then 'Bug 21945
                            If HandleType <> "No Handle - Guts Only - No Prep - Stat. Appearance" Then  'Bug 22423
                                If IsExteriorDoor Then
                                    If Not IsVinyl Then
                                        HalfCylinder.Visible = True
                                    End If
                                End If
                            End If
                        End If
                    End If
                End If
            End If
        End If

        ' This must stay after the show logic. Ultra French outswing doors rated Impact Missile D
        ' - Zone 3 lose the half cylinder even when every condition above showed it.
        If IsFrenchHinged And strOperation = "Outswing" AndAlso strPerformanceDoorRating.Contains("Impact Missile D - Zone 3") AndAlso IsUltra Then
            HalfCylinder.Visible = False
        End If


        ValidateCurrentQuestion(HalfCylinder)

    End Sub
#End Region

#Region "Filter Boring Question"
    Private Sub Filter_BoringQuestion(ByVal SourceWindow As AWindow, ByRef Boring As Question)
        If Boring Is Nothing Then Exit Sub
        Dim bolAnyBore As Boolean = False
        Dim strDoorHardware As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Hardware-Accessories", "Door Hardware", True)
        Dim bolIsFSCEXtDoor As Boolean = CSSharedFunctions.CC_IsFSCExteriorDoor(SourceWindow)
        Dim bolIsNewKoPanels As Boolean = CSSharedFunctions.CC_IsNewKDoorPanels(SourceWindow)
        Dim bolIsInteriorSwingingDoor As Boolean = CSSharedFunctions.CC_IsInteriorSwingingDoor(SourceWindow)
        Dim bolIsInteriorPocketDoor As Boolean = CSSharedFunctions.CC_IsInteriorPocketDoor(SourceWindow)
        Dim bolIsInterior As Boolean = CSSharedFunctions.CC_IsInteriorDoor(SourceWindow)
        Dim bolIsOneWide As Boolean = CSSharedFunctions.CC_IsOneWide(SourceWindow)
        Dim bolIsFrenchHinged As Boolean = CSSharedFunctions.CC_IsFrenchHinged(SourceWindow)
        Dim bolIsAllStat As Boolean = CSSharedFunctions.CC_IsAllStat(SourceWindow)
        Dim bolIsAnyBore As Boolean = CSSharedFunctions.CC_Anybore(SourceWindow)
        Dim strUnitType As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Unit Type", True)
        Dim objWidthD As WeltaRia.Dimension = SourceWindow.Dimensions("Call Width")
        Dim objHeightD As WeltaRia.Dimension = SourceWindow.Dimensions("Call Height")
        Dim strOveralHeight As String = ""
        Dim strOveralWidth As String = ""
        Dim strModel As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Model", True)
        Dim strMaterial As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Sash Material", True)
        Dim strHinging As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Hinging", True)
        Dim strNominalSize As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Nominal Size", False)
        Dim strPanelStyle As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Panel Style", True)
        Dim strGlassSize As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Glass", "Glass Size", True)
        Dim bolIsSmallStile As Boolean = CSSharedFunctions.CC_IsUnder338Stile(SourceWindow)


        ' Width and height text are read only when both are answered. Otherwise they stay empty,
        ' and the 2-8/2-10 width match below cannot succeed.
        If objWidthD.CurrentAnswer IsNot Nothing AndAlso objHeightD.CurrentAnswer IsNot Nothing Then
            strOveralWidth = SourceWindow.Dimensions("Call Width").CurrentAnswer.DisplayName
            strOveralHeight = SourceWindow.Dimensions("Call Height").CurrentAnswer.DisplayName
        End If

        ' Either no-lock bore hardware choice shows the question regardless of door type.
        If strDoorHardware = "No Lock - Display Bore Options" Or strDoorHardware = "No Lock - Bore Options w/ 2 Point Flush Bolt" Then
            Boring.Visible = True
        ElseIf bolIsInteriorSwingingDoor And Not bolIsAllStat Then
            Boring.Visible = True
        ElseIf bolIsInteriorPocketDoor AndAlso (strUnitType = "Complete Unit" OrElse strUnitType = "Mull Kit" OrElse strUnitType = "Sash Only" OrElse (strDoorHardware = "No Lock - Display Bore Options" AndAlso strUnitType = "Frame Only" AndAlso strMaterial = "Fiberglass")) Then ''Display all the options if pocket door
            Boring.Visible = True
        End If

        ''Case 17801
        ''2-3/4" Backset Answer Specs:
        ''A) All exterior doors will hide the 3" backset option
        ''B) Interior wood or metal doors will hide the 3" backset option
        ''C) All fiberglass door possibilities will hide the 3" backset option:
        ''D) For interior door: Active or bothactive hinging of any material whose width is under 17 5/8" will hide the 3" backset option
        ''E) For interior door: In swing door with active hinging of any material whose width is over 17 5/8" and under 3'-10 can not be bored with 3" backset, therefore if an interior in swing is any
        ''material and any active hinging logic for unit width over 17 5/8" and under 3'-10 options 
        ''H) For interior in swing door, bothactive and any material if under 17 5/8" and less than 3'-10" hide 3" backset option
        ''F) Hide the backset option 2 1/8 face with 3" backset and allow the user to select custom bore
        ''G) For sidelites use same criteria as other interior doors 
        ''I) Option 2-1/8" Face with 3" Backset is not available on either interior door or glass panel if the unit is an existing Ko door and the Ko door is 10" tall
        ''2-3/8" backset specs
        ''A) All exterior doors will hide the 2-3/8" backset option
        ''B) Interior wood or metal doors will hide the 2-3/8" backset option
        ''C) All fiberglass door possibilities will hide the 2-3/8" backset option:
        ''D) For interior door: Active or bothactive hinging of any material whose width is under 17 5/8" will hide the 2-3/8" backset option:
        ''E) For interior door: Active or bothactive hinging of any material whose width is over 3'-10" and longer than a 2-8 door can get 2-3/8" backset option.
        ''F)For interior door: In swing door with active hinging of any material whose width is over 17 5/8" and under 3'-10 can not be bored with 2-3/8" backset,therefore if an interior in swing is any material and any active hinging 
        ''logic for unit width over 17 5/8" and under 3'-10 will hide the 2-3/8"backset option
        ''H) For sidelites use same criteria as other interior doors for Backset options
        ''Otherwise, default to false
        bolAnyBore = False
        ' The ElseIf chain stops at the first match. Any match hides the 2-3/4" answer. 17.625
        ' matches the 17-5/8" in the spec above.
        If Boring.Visible Then
            If Not Boring.Answers("2-1/8"" Face with 2-3/4"" Backset") Is Nothing Then


                If Boring.Answers("2-1/8"" Face with 2-3/4"" Backset").Visible Then
                    'Case 17801
                    '2-3/4" Backset Answer Specs:
                    'A) All exterior doors will hide the 3" backset option.

                    If bolIsFSCEXtDoor Then
                        bolAnyBore = True

                        'B) Interior wood or metal doors will hide the 3" backset option, 
                    ElseIf Not (bolIsInterior) And Not (strMaterial = "Fiberglass") And Not strMaterial.Contains("Steel") Then ''Bug 21498  CDIA 20219
                        bolAnyBore = True

                        'G) For sidelites use same criteria as other interior doors 
                    ElseIf SourceWindow.Width <= 17.625 And Not strModel = "Flush" And bolIsInteriorSwingingDoor And bolIsOneWide Then
                        bolAnyBore = True

                    ElseIf SourceWindow.Width <= 34.0 And Not strModel = "Flush" And bolIsInteriorSwingingDoor And bolIsFrenchHinged Then
                        bolAnyBore = True

                    ElseIf SourceWindow.Width <= 33.625 And Not strModel = "Flush" And strHinging = "Both Active" And bolIsInteriorSwingingDoor Then ''No wide fixed panel doors
                        bolAnyBore = True

                    ElseIf bolIsInteriorPocketDoor Then
                        bolAnyBore = True

                    ElseIf (strNominalSize.Contains("2-6") Or strNominalSize.Contains("5-0")) And strMaterial = "Fiberglass" And Not bolIsAnyBore Then 'Bug 17972
                        bolAnyBore = True

                    ElseIf bolIsNewKoPanels And strMaterial = "Fiberglass" And strPanelStyle = "10 (Flush Glazed)" Then
                        'PMR 15587
                        bolAnyBore = True

                    ElseIf bolIsNewKoPanels And strMaterial = "Fiberglass" And (strOveralWidth = "2-8" Or strOveralWidth = "2-10") And (strGlassSize.Contains("48""") Or strGlassSize.Contains("64""") Or strGlassSize.Contains("80""") Or strGlassSize.Contains("56.35""")) Then
                        bolAnyBore = True
                    End If

                    If bolAnyBore = True Then
                        Boring.Answers("2-1/8"" Face with 2-3/4"" Backset").Visible = False
                    End If
                End If
            End If
        End If
        ' The flag is shared with the 2-3/4" block above and must be reset here. Otherwise a match
        ' there would also hide the 2-3/8" answer.
        bolAnyBore = False
        If Boring.Visible Then
            If Not Boring.Answers("2-1/8"" Face with 2-3/8"" Backset") Is Nothing Then

                If Boring.Answers("2-1/8"" Face with 2-3/8"" Backset").Visible Then
                    ' Only the first five rules of the 2-3/4" list apply to 2-3/8". Pocket doors
                    ' and the fiberglass size and panel rules do not hide this answer.
                    If bolIsFSCEXtDoor Then
                        bolAnyBore = True
                        'B) Interior wood or metal doors will hide the 3" backset option, 
                    ElseIf Not (bolIsInterior) And Not (strMaterial = "Fiberglass") And Not strMaterial.Contains("Steel") Then ''Bug 21498  CDIA 20219
                        bolAnyBore = True

                        'G) For sidelites use same criteria as other interior doors 
                    ElseIf SourceWindow.Width <= 17.625 And Not strModel = "Flush" And bolIsInteriorSwingingDoor And bolIsOneWide Then
                        bolAnyBore = True

                    ElseIf SourceWindow.Width <= 34.0 And Not strModel = "Flush" And bolIsInteriorSwingingDoor And bolIsFrenchHinged Then
                        bolAnyBore = True

                    ElseIf SourceWindow.Width <= 33.625 And Not strModel = "Flush" And strHinging = "Both Active" And bolIsInteriorSwingingDoor Then ''No wide fixed panel doors
                        bolAnyBore = True
                    End If

                    If bolAnyBore = True Then
                        Boring.Answers("2-1/8"" Face with 2-3/8"" Backset").Visible = False
                    End If

                End If


            End If
        End If

        'Bore 1 Hole : 2-1/8"
        If Boring.Visible Then
            If Not Boring.Answers("Bore 1 Hole : 2-1/8""") Is Nothing Then
                If Boring.Answers("Bore 1 Hole : 2-1/8""").Visible Then
                    ' The 1-hole and 2-hole bores are hidden for FSC exterior, interior,
                    ' fiberglass and steel doors.
                    If bolIsFSCEXtDoor Or bolIsInterior Or strMaterial = "Fiberglass" Or strMaterial.Contains("Steel") Then
                        Boring.Answers("Bore 1 Hole : 2-1/8""").Visible = False
                    End If
                End If
            End If
        End If
        ''Bug 2445
        'Bore 2 Holes : 2-1/8"
        If Boring.Visible Then
            If Not Boring.Answers("Bore 2 Holes : 2-1/8""") Is Nothing Then
                If Boring.Answers("Bore 2 Holes : 2-1/8""").Visible Then
                    If bolIsFSCEXtDoor Or bolIsInterior Or strMaterial = "Fiberglass" Or strMaterial.Contains("Steel") Then
                        Boring.Answers("Bore 2 Holes : 2-1/8""").Visible = False
                    End If
                End If
            End If
        End If
        'Bore 2 Holes : 2-1/8" with 1-1/2" Deadlock
        If Boring.Visible Then
            If Not Boring.Answers("Bore 2 Holes : 2-1/8"" with 1-1/2"" Deadlock") Is Nothing Then
                If Boring.Answers("Bore 2 Holes : 2-1/8"" with 1-1/2"" Deadlock").Visible Then
                    ' Unlike the bores above, the deadlock bore has no FSC exterior test.
                    If bolIsInterior Or strMaterial = "Fiberglass" Or strMaterial.Contains("Steel") Then
                        Boring.Answers("Bore 2 Holes : 2-1/8"" with 1-1/2"" Deadlock").Visible = False
                    End If
                End If
            End If
        End If

        'None
        If Boring.Visible Then
            If Not Boring.Answers("None") Is Nothing Then
                If Boring.Answers("None").Visible Then
                    'CDI 36350
                    If bolIsFSCEXtDoor Or strMaterial.Contains("Steel") Then
                        Boring.Answers("None").Visible = False
                    End If
                End If
            End If
        End If
        'Custom Bore
        If Boring.Visible Then
            If Not Boring.Answers("Custom Bore") Is Nothing Then
                If Boring.Answers("Custom Bore").Visible Then
                    'CDI 36350
                    If bolIsFSCEXtDoor Or strMaterial.Contains("Steel") Then
                        Boring.Answers("Custom Bore").Visible = False
                    End If
                End If
            End If
        End If

        ''removed others in favor of fixed backset options for CDI 25019
        If strUnitType = "Frame Only" And strMaterial = "Fiberglass" Then
            ' This must run before the Yes/No step below. Frame-only fiberglass keeps only the Yes
            ' and No answers, which that step shows again.
            Boring.HideAllAnswers()
        End If

        ''Case 43973 demolition bore yes/no question
        ''Case 50475
        If Not Boring.Answers("Yes") Is Nothing Then
            ' Yes and No belong only to frame-only fiberglass. They are shown there and hidden
            ' everywhere else.
            If strUnitType <> "Frame Only" OrElse strMaterial <> "Fiberglass" Then
                Boring.Answers("Yes").Visible = False
            Else
                Boring.Answers("Yes").Visible = True
            End If
        End If
        If Not Boring.Answers("No") Is Nothing Then
            If strUnitType <> "Frame Only" OrElse strMaterial <> "Fiberglass" Then
                Boring.Answers("No").Visible = False
            Else
                Boring.Answers("No").Visible = True
            End If
        End If

        ''TA 40108
        If bolIsSmallStile AndAlso (strDoorHardware = "No Lock - Display Bore Options" Or strDoorHardware = "No Lock - Bore Options w/ 2 Point Flush Bolt") Then
            ' This comes after the per-answer rules and overrides them. For small stiles with
            ' no-lock bore hardware, only None and Custom Bore remain, even where steel or FSC
            ' exterior rules had hidden them.
            Boring.HideAllAnswers()
            Boring.Answers.SetVisible(True, "None")
            Boring.Answers.SetVisible(True, "Custom Bore")
        End If

        ' Question visibility is settled only after the answer filtering. The answer rules above
        ' therefore run on a question that may end up hidden here.
        If Boring.Visible Then
            ' Astragal-only units keep the question only when French hinged. Frame-only units keep
            ' it only when fiberglass.
            If strUnitType = "Complete Unit" OrElse strUnitType = "Mull Kit" OrElse strUnitType = "Sash Only" OrElse (strUnitType = "Astragal Only" AndAlso bolIsFrenchHinged) OrElse (strUnitType = "Frame Only" AndAlso strMaterial = "Fiberglass") Then
                'Display
            Else
                Boring.Visible = False
            End If

        End If

        ''Set the bore to None
        If Not Boring Is Nothing AndAlso CSSharedFunctions.CC_IsCGImyQ(SourceWindow) Then
            ' This is set after all filtering and without checking whether None is visible, so it
            ' wins over the visibility rules above.
            Boring.SetCurrentAnswer("None")
            Boring.AnsweredBy = AnsweredBy.DEFAULT_CONFIG
        End If

        ValidateCurrentQuestion(Boring)

    End Sub
#End Region

End Class
