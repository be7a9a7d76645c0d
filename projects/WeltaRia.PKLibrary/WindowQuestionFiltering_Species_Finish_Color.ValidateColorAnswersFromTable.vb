' Decides which answers of a color question are offered for the given finish, and collects backend
' names for a follow-up check. Every answer is hidden first. A lookup table then turns answers
' back on, and a chain of finish-, product- and unit-specific rules inside the same loop forces
' some answers visible or hidden and assigns help images. Because those rules run in sequence for
' each answer, a later rule overrides an earlier one for the same answer. After the loop, the
' collected names decide whether AnsweredBy on the current answer is cleared, and they are handed
' to ValidateInternalAnswers.
Imports TormeVex
Imports WeltaRia

Partial Public Class WindowQuestionFiltering_Species_Finish_Color
    Inherits VSAPKLibrary

#Region "Validate Color Answers By Table"
    ''' <summary>
    ''' Validates the color answers from table.
    ''' </summary>
    ''' <param name="SourceWindow">The source window.</param>
    ''' <param name="strTempFinish">The string temp finish.</param>
    ''' <param name="TempColor">Color of the temp.</param>
    Private Sub ValidateColorAnswersFromTable(ByVal SourceWindow As AWindow, ByVal strTempFinish As String, ByRef TempColor As Question)
        ' With no question there is nothing to filter, so visibility, help images and AnsweredBy
        ' stay untouched and ValidateInternalAnswers is never called.
        If TempColor Is Nothing Then Exit Sub

        Dim blnIsMax4500UnitType As Boolean
        Dim blnIsForgent As Boolean
        Dim blnIsCasement As Boolean
        Dim blnIsAwning As Boolean
        Dim blnIsCasementBay As Boolean
        Dim blnIsCasementBow As Boolean
        Dim blnIsExteriorDoor As Boolean
        Dim blnIsSwingingDoorTransom As Boolean
        Dim blnIsSlidingDoor As Boolean
        Dim blnIsSlidingDoorTransom As Boolean
        Dim blnIsUltra As Boolean
        Dim blnIsUserOnDevServer As Boolean
        Dim strValue As String
        Dim blnVinyl As Boolean
        Dim blnIsVivante As Boolean
        Dim blnIsNewKDoorPanels As Boolean
        Dim blnIsVistaLuxe As Boolean
        Dim blnIsVistaLuxeAL As Boolean
        Dim strUnitType As String
        Dim blnStandAloneComponentPartsScreen As Boolean
        ' Collects backend names that the code after the loop treats specially. It can hold the
        ' same name more than once; only membership is tested in this method.
        Dim arList As New List(Of String)
        ' Each product flag is evaluated once here, before the loop, so every answer is judged
        ' against the same window state.
        blnIsUltra = CC_IsUltra(SourceWindow)
        blnIsVistaLuxe = CC_IsVistaLuxe(SourceWindow)
        blnIsVistaLuxeAL = CC_IsVistaLuxeAL(SourceWindow)
        blnIsMax4500UnitType = CC_Is4500(SourceWindow)
        blnIsCasement = CC_IsCasement(SourceWindow)
        blnIsAwning = CC_IsAwning(SourceWindow)
        blnIsCasementBay = CC_IsCasementBay(SourceWindow)
        blnIsCasementBow = CC_IsCasementBow(SourceWindow)
        blnIsExteriorDoor = CC_IsFSCExteriorDoor(SourceWindow)
        blnIsSwingingDoorTransom = CC_IsFSCSwingingDoorTransom(SourceWindow)
        blnIsSlidingDoor = CC_IsFSCSlidingDoor(SourceWindow)
        blnIsSlidingDoorTransom = CC_IsFSCSlidingDoorTransom(SourceWindow)
        blnVinyl = CC_IsVinyl(SourceWindow)
        blnIsForgent = CC_IsAnyForgent(SourceWindow)
        blnIsVivante = CC_IsVivante(SourceWindow)
        blnIsUserOnDevServer = CC_IsUserOnDevServer(SourceWindow)
        blnIsNewKDoorPanels = CC_IsNewKDoorPanels(SourceWindow)
        blnStandAloneComponentPartsScreen = CC_IsStandAloneComponentPartsScreen(SourceWindow)

        ' The unit type read here gates the "Complete Unit" / "Mull Kit" checks that add named
        ' colors to arList.
        strUnitType = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Unit Type", True, "")
        ' Overriding the unit type means those checks can never match for field service. For
        ' example, a field-service window whose Unit Type is "Complete Unit" still adds no Auburn
        ' or Sand to arList.
        If CC_IsFieldService(SourceWindow) Then
            strUnitType = "Any Replacement Item"
        End If
        ' Hiding everything first matters because the table lookup below can only switch answers
        ' on. An answer with no "True" entry therefore stays hidden unless a later rule forces it
        ' visible.
        Call TempColor.HideAllAnswers()
        REM Custom Color is removed option for certain color
        '*****Re-hide colors

        For Each objAnswer As Answer In TempColor.Answers
            ' Only the exact string "True" reveals the answer. Any other returned value leaves it
            ' hidden at this point.
            strValue = PK_LookupAttribute(SourceWindow, "10", strTempFinish, objAnswer.BackendName, "-")
            If strValue = "True" Then objAnswer.Visible = True
            ' Under Colored Prefinish, Beige is always collected, whatever its visibility. Steel
            ' Gray and Midnight are shown only when CC_IsCGImyQ returns True, even if the table
            ' left them hidden.
            If strTempFinish = "Colored Prefinish" Then
                If objAnswer.BackendName = "Beige" Then
                    arList.Add("Beige")
                End If
                If (objAnswer.BackendName = "Steel Gray" Or objAnswer.BackendName = "Midnight") AndAlso CC_IsCGImyQ(SourceWindow) Then
                    objAnswer.Visible = True
                End If
            End If
            '********** ANODIZED ************
            If strTempFinish = "Anodized" Or strTempFinish = "All Colors Screen-Anodized" Then
                ' Contains is a case-sensitive substring test, so "Custom" as well as "1st Custom
                ' Color" through "5th Custom Color" are collected for both anodized finishes.
                If objAnswer.BackendName.Contains("Custom") Then
                    arList.Add(objAnswer.BackendName)
                End If
                Select Case objAnswer.BackendName
                    Case "Auburn", "Light Bronze", "Medium Bronze"
                        ' Named anodized colors join arList only for whole units and mull kits.
                        ' Their help images below are assigned for every unit type.
                        If strUnitType = "Complete Unit" Or strUnitType = "Mull Kit" Then
                            arList.Add(objAnswer.BackendName)
                        End If
                        If objAnswer.BackendName = "Auburn" Then objAnswer.HelpImage = "QA\Milenix\Images\ALL_EXTCOLOR\S-AAU.gif"
                        If objAnswer.BackendName = "Light Bronze" Then objAnswer.HelpImage = "QA\Milenix\Images\ALL_EXTCOLOR\S-ALB.gif"
                        If objAnswer.BackendName = "Medium Bronze" Then objAnswer.HelpImage = "QA\Milenix\Images\ALL_EXTCOLOR\S-AMB.gif"
                End Select
            End If
            '######### ALL COLORS SCREEN - Mica 70% Fluoropolymer ##########
            If strTempFinish = "Mica 70% Fluoropolymer" Or strTempFinish = "All Colors Screen-Mica" Then
                ' Same pattern as the anodized block: custom names are always collected, and the
                ' named Mica colors are collected only for Complete Unit or Mull Kit.
                If objAnswer.BackendName.Contains("Custom") Then
                    arList.Add(objAnswer.BackendName)
                End If
                Select Case objAnswer.BackendName
                    Case "Autumn Spice", "Cafe Noir", "Cashmere Pearl", "Driftwood", "Espresso", "Golden Harvest", "Hazelnut", "Pearlescent White", "Pesto"
                        If strUnitType = "Complete Unit" Or strUnitType = "Mull Kit" Then
                            arList.Add(objAnswer.BackendName)
                        End If
                        If objAnswer.BackendName = "Autumn Spice" Then objAnswer.HelpImage = "QA\Milenix\Images\ALL_EXTCOLOR\S-MAS.gif"
                        If objAnswer.BackendName = "Cafe Noir" Then objAnswer.HelpImage = "QA\Milenix\Images\ALL_EXTCOLOR\S-MCN.gif"
                        If objAnswer.BackendName = "Cashmere Pearl" Then objAnswer.HelpImage = "QA\Milenix\Images\ALL_EXTCOLOR\S-MCP.gif"
                        If objAnswer.BackendName = "Driftwood" Then objAnswer.HelpImage = "QA\Milenix\Images\ALL_EXTCOLOR\S-MDW.gif"
                        If objAnswer.BackendName = "Espresso" Then objAnswer.HelpImage = "QA\Milenix\Images\ALL_EXTCOLOR\S-MES.gif"
                        If objAnswer.BackendName = "Golden Harvest" Then objAnswer.HelpImage = "QA\Milenix\Images\ALL_EXTCOLOR\S-MGH.gif"
                        If objAnswer.BackendName = "Hazelnut" Then objAnswer.HelpImage = "QA\Milenix\Images\ALL_EXTCOLOR\S-MHZ.gif"
                        If objAnswer.BackendName = "Pearlescent White" Then objAnswer.HelpImage = "QA\Milenix\Images\ALL_EXTCOLOR\S-MPW.gif"
                        If objAnswer.BackendName = "Pesto" Then objAnswer.HelpImage = "QA\Milenix\Images\ALL_EXTCOLOR\S-MPT.gif"
                End Select
            End If
            '######### 70% Fluoropolymer ##########
            If strTempFinish = "70% Fluoropolymer" Then
                ' Mill is collected for this finish regardless of unit type or visibility.
                If objAnswer.BackendName = "Mill" Then
                    arList.Add("Mill")
                End If
                Select Case objAnswer.BackendName
                    Case "Antique Red", "Bay Leaf", "Butterscotch", "Cape Cod", "Frosted Jade", "Kiwi", "Manchester", "Merlot", "Patriotic Blue", "Pumpkin Spice", "Sand", "Waterford"
                        If strUnitType = "Complete Unit" Or strUnitType = "Mull Kit" Then
                            arList.Add(objAnswer.BackendName)
                        End If
                        If objAnswer.BackendName = "Antique Red" Then objAnswer.HelpImage = "QA\Milenix\Images\ALL_EXTCOLOR\S-AR.gif"
                        If objAnswer.BackendName = "Bay Leaf" Then objAnswer.HelpImage = "QA\Milenix\Images\ALL_EXTCOLOR\S-BL.gif"
                        If objAnswer.BackendName = "Butterscotch" Then objAnswer.HelpImage = "QA\Milenix\Images\ALL_EXTCOLOR\S-BS.gif"
                        If objAnswer.BackendName = "Cape Cod" Then objAnswer.HelpImage = "QA\Milenix\Images\ALL_EXTCOLOR\S-CC.gif"
                        If objAnswer.BackendName = "Frosted Jade" Then objAnswer.HelpImage = "QA\Milenix\Images\ALL_EXTCOLOR\S-FJ.gif"
                        If objAnswer.BackendName = "Kiwi" Then objAnswer.HelpImage = "QA\Milenix\Images\ALL_EXTCOLOR\S-KI.gif"
                        If objAnswer.BackendName = "Manchester" Then objAnswer.HelpImage = "QA\Milenix\Images\ALL_EXTCOLOR\S-MN.gif"
                        If objAnswer.BackendName = "Merlot" Then objAnswer.HelpImage = "QA\Milenix\Images\ALL_EXTCOLOR\S-ML.gif"
                        If objAnswer.BackendName = "Patriotic Blue" Then objAnswer.HelpImage = "QA\Milenix\Images\ALL_EXTCOLOR\S-PB.gif"
                        If objAnswer.BackendName = "Pumpkin Spice" Then objAnswer.HelpImage = "QA\Milenix\Images\ALL_EXTCOLOR\S-PS.gif"
                        ' Sand gets its help image only when the question is not the one displayed
                        ' as "Screen Color". On that question Sand keeps whatever image it already
                        ' had.
                        If objAnswer.BackendName = "Sand" Then
                            If TempColor.DisplayName <> "Screen Color" Then
                                objAnswer.HelpImage = "QA\Milenix\Images\ALL_EXTCOLOR\S-SN.gif"
                            End If
                        End If
                        If objAnswer.BackendName = "Waterford" Then objAnswer.HelpImage = "QA\Milenix\Images\ALL_EXTCOLOR\S-WF.gif"
                End Select
            End If
            '######### K-Kron2 AND ALL COLOR SCREEN ##########
            If strTempFinish = "K-Kron2" Or strTempFinish = "All Colors Screen" Then
                ' Same color list and images as the 70% Fluoropolymer block. The two blocks test
                ' different finish strings, so at most one of them runs for a given call.
                Select Case objAnswer.BackendName
                    Case "Antique Red", "Bay Leaf", "Butterscotch", "Cape Cod", "Frosted Jade", "Kiwi", "Manchester", "Merlot", "Patriotic Blue", "Pumpkin Spice", "Sand", "Waterford"
                        If strUnitType = "Complete Unit" Or strUnitType = "Mull Kit" Then
                            arList.Add(objAnswer.BackendName)
                        End If
                        If objAnswer.BackendName = "Antique Red" Then objAnswer.HelpImage = "QA\Milenix\Images\ALL_EXTCOLOR\S-AR.gif"
                        If objAnswer.BackendName = "Bay Leaf" Then objAnswer.HelpImage = "QA\Milenix\Images\ALL_EXTCOLOR\S-BL.gif"
                        If objAnswer.BackendName = "Butterscotch" Then objAnswer.HelpImage = "QA\Milenix\Images\ALL_EXTCOLOR\S-BS.gif"
                        If objAnswer.BackendName = "Cape Cod" Then objAnswer.HelpImage = "QA\Milenix\Images\ALL_EXTCOLOR\S-CC.gif"
                        If objAnswer.BackendName = "Frosted Jade" Then objAnswer.HelpImage = "QA\Milenix\Images\ALL_EXTCOLOR\S-FJ.gif"
                        If objAnswer.BackendName = "Kiwi" Then objAnswer.HelpImage = "QA\Milenix\Images\ALL_EXTCOLOR\S-KI.gif"
                        If objAnswer.BackendName = "Manchester" Then objAnswer.HelpImage = "QA\Milenix\Images\ALL_EXTCOLOR\S-MN.gif"
                        If objAnswer.BackendName = "Merlot" Then objAnswer.HelpImage = "QA\Milenix\Images\ALL_EXTCOLOR\S-ML.gif"
                        If objAnswer.BackendName = "Patriotic Blue" Then objAnswer.HelpImage = "QA\Milenix\Images\ALL_EXTCOLOR\S-PB.gif"
                        If objAnswer.BackendName = "Pumpkin Spice" Then objAnswer.HelpImage = "QA\Milenix\Images\ALL_EXTCOLOR\S-PS.gif"
                        If objAnswer.BackendName = "Sand" Then
                            If TempColor.DisplayName <> "Screen Color" Then
                                objAnswer.HelpImage = "QA\Milenix\Images\ALL_EXTCOLOR\S-SN.gif"
                            End If
                        End If
                        If objAnswer.BackendName = "Waterford" Then objAnswer.HelpImage = "QA\Milenix\Images\ALL_EXTCOLOR\S-WF.gif"
                End Select
            End If

            ' For this finish these three answers are hidden even when the table marked them
            ' "True".
            If strTempFinish = "4500 Screen Feature" Then
                If objAnswer.BackendName = "M.White" Or objAnswer.BackendName = "R.Sandstone" Or _
                     objAnswer.BackendName = "Sandstone" Then objAnswer.Visible = False
            End If

            ' The custom slots, Silver and Moondance are forced visible, overriding a non-"True"
            ' table result, unless the finish is in the exclusion list. For example, finish
            ' "Casement" on "Classic Series" is excluded and keeps the table result, while
            ' "Casement" on any other series is forced visible.
            If objAnswer.BackendName = "1st Custom Color" Or objAnswer.BackendName = "2nd Custom Color" Or objAnswer.BackendName = "3rd Custom Color" _
                Or objAnswer.BackendName = "4th Custom Color" Or objAnswer.BackendName = "5th Custom Color" Or objAnswer.BackendName = "Silver" _
                Or objAnswer.BackendName = "Moondance" Then
                If Not (strTempFinish = "Forgent" Or strTempFinish = "Interior Paint" Or strTempFinish = "Polyester" Or strTempFinish = "Retractable Screen" _
                    Or strTempFinish = "Casement Swinging Screen" _
                   Or ((strTempFinish = "Casement" Or strTempFinish = "FrenchCasement") And SourceWindow.SeriesName = "Classic Series")) Then
                    objAnswer.Visible = True
                End If
            End If
            ' On windows where CC_IsAnyForgent is True, Custom and 1st Custom Color are hidden for
            ' Ultra exterior or sliding doors and collected otherwise. For example, on an Ultra
            ' sliding door with finish "Anodized", 1st Custom Color is made visible at the step
            ' above and then hidden again here.
            If blnIsForgent Then
                If objAnswer.BackendName = "Custom" Then
                    If blnIsUltra And (blnIsExteriorDoor Or blnIsSlidingDoor) Then
                        objAnswer.Visible = False
                    Else
                        arList.Add("Custom")
                    End If
                End If
                If objAnswer.BackendName = "1st Custom Color" Then
                    If blnIsUltra And (blnIsExteriorDoor Or blnIsSlidingDoor) Then
                        objAnswer.Visible = False
                    Else
                        arList.Add("1st Custom Color")
                    End If
                End If
                ' Undecided is collected on these windows whatever its visibility.
                If objAnswer.BackendName = "Undecided" Then
                    arList.Add("Undecided")
                End If
            End If
            ' These five names are added on every loop pass, whatever the current answer is. With
            ' N answers, each name appears N times in arList, which does not change the Contains
            ' test below.
            If blnIsVistaLuxeAL Then
                arList.Add("1st Custom Color")
                arList.Add("2nd Custom Color")
                arList.Add("3rd Custom Color")
                arList.Add("4th Custom Color")
                arList.Add("5th Custom Color")
            End If
            ' Cloud White is hidden when CC_IsCloudWhiteAuthorized returns False, overriding any
            ' earlier step that showed it.
            If objAnswer.BackendName = "Cloud White" Then
                If Not CC_IsCloudWhiteAuthorized(SourceWindow) Then
                    objAnswer.Visible = False
                End If
            End If
            If objAnswer.BackendName = "Chestnut Bronze" Then
                ' Chestnut Bronze survives only if all three hold: it is authorized, the product
                ' is Ultra or VistaLuxe, and the unit is a casement, casement bay, casement bow or
                ' awning. For example, an authorized Ultra awning keeps its current visibility,
                ' while an authorized VistaLuxe sliding door hides it.
                If (Not CC_IsChestnutBronzeAuthorized(SourceWindow)) Or _
                    ((Not (blnIsUltra Or blnIsVistaLuxe)) Or (Not (blnIsCasement Or blnIsCasementBay Or blnIsCasementBow Or blnIsAwning))) Then
                    objAnswer.Visible = False
                End If
            End If
            If strTempFinish = "Stain with Double Coat Sealer" Or strTempFinish = "Stain with Clear Top Coat" Then
                ' On Vivante, each known stain gets its own help image. Every other answer is
                ' hidden, except Undecided and names containing "Custom".
                If (blnIsVivante) Then
                    If objAnswer.BackendName = "Brown Cherry" Then
                        objAnswer.HelpImage = "QA\Milenix\Images\ALL_INTFINISH\BCM.gif"
                    ElseIf objAnswer.BackendName = "Brown Mahogany" Then
                        objAnswer.HelpImage = "QA\Milenix\Images\ALL_INTFINISH\BMM.gif"
                    ElseIf objAnswer.BackendName = "Dark Walnut" Then
                        objAnswer.HelpImage = "QA\Milenix\Images\ALL_INTFINISH\DWM.gif"
                    ElseIf objAnswer.BackendName = "Ebony" Then
                        objAnswer.HelpImage = "QA\Milenix\Images\ALL_INTFINISH\EBM.gif"
                    ElseIf objAnswer.BackendName = "Fumed Oak" Then
                        objAnswer.HelpImage = "QA\Milenix\Images\ALL_INTFINISH\FOM.gif"
                    ElseIf objAnswer.BackendName = "Gunstock" Then
                        objAnswer.HelpImage = "QA\Milenix\Images\ALL_INTFINISH\GSM.gif"
                    ElseIf objAnswer.BackendName = "Regency Mahogany" Then
                        objAnswer.HelpImage = "QA\Milenix\Images\ALL_INTFINISH\RMM.gif"
                    ElseIf objAnswer.BackendName = "San Miguel" Then
                        objAnswer.HelpImage = "QA\Milenix\Images\ALL_INTFINISH\SMM.gif"
                    ElseIf objAnswer.BackendName = "Natural Mahogany" Then
                        objAnswer.HelpImage = "QA\Milenix\Images\ALL_INTFINISH\NM.jpg"
                    Else
                        ' This is the only place in the stain block that hides unknown answers.
                        ' The non-Vivante branch leaves them as the earlier steps set them.
                        If objAnswer.BackendName <> "Undecided" And Not objAnswer.BackendName.Contains("Custom") Then
                            objAnswer.Visible = False
                        End If
                    End If
                Else
                    ' Non-Vivante stains use a separate set of help images, and Natural Mahogany
                    ' is always hidden here.
                    If objAnswer.BackendName = "Brown Cherry" Then objAnswer.HelpImage = "QA\Milenix\Images\ALL_INTFINISH\BC.gif"
                    If objAnswer.BackendName = "Brown Mahogany" Then objAnswer.HelpImage = "QA\Milenix\Images\ALL_INTFINISH\BM.gif"
                    If objAnswer.BackendName = "Dark Walnut" Then objAnswer.HelpImage = "QA\Milenix\Images\ALL_INTFINISH\DW.gif"
                    If objAnswer.BackendName = "Ebony" Then objAnswer.HelpImage = "QA\Milenix\Images\ALL_INTFINISH\EB.gif"
                    If objAnswer.BackendName = "Fumed Oak" Then objAnswer.HelpImage = "QA\Milenix\Images\ALL_INTFINISH\FO.gif"
                    If objAnswer.BackendName = "Gunstock" Then objAnswer.HelpImage = "QA\Milenix\Images\ALL_INTFINISH\GS.gif"
                    If objAnswer.BackendName = "Regency Mahogany" Then objAnswer.HelpImage = "QA\Milenix\Images\ALL_INTFINISH\RM.gif"
                    If objAnswer.BackendName = "San Miguel" Then objAnswer.HelpImage = "QA\Milenix\Images\ALL_INTFINISH\SM.gif"
                    If objAnswer.BackendName = "Natural Mahogany" Then objAnswer.Visible = False
                    ' Not binds tighter than Or, so the listed stains are hidden either when
                    ' special stains are not authorized or when the window is vinyl. Either
                    ' condition on its own is enough.
                    If Not CC_IsSpecialStainAuthorized(SourceWindow) Or blnVinyl Then
                        Select Case objAnswer.BackendName
                            Case "Gunstock", "Fumed Oak", "Dark Walnut", "San Miguel", "Brown Cherry", _
                                 "Regency Mahogany", "Brown Mahogany"
                                objAnswer.Visible = False
                        End Select
                    End If
                End If
            End If
            ' On the stand-alone component-parts screen, Sand gets a different image for these
            ' screen finishes. These finish strings never match the fluoropolymer blocks, so the
            ' two Sand image rules cannot conflict.
            If blnStandAloneComponentPartsScreen And (strTempFinish = "Casement Screen" Or strTempFinish = "French Casement Screen" Or _
                strTempFinish = "Forgent Screen" Or strTempFinish = "Teutonic Screen") Then
                If objAnswer.BackendName = "Sand" Then objAnswer.HelpImage = "QA\Milenix\Images\ALL_EXTCOLOR\SN.gif"
            End If
            '##### VIVANTE DOOR COLORS #####
            If (strTempFinish = "3/4"" Profile" Or strTempFinish = "3/4"" Profile Bi-Color") And (blnIsExteriorDoor _
                    Or blnIsSwingingDoorTransom Or blnIsSlidingDoor Or blnIsSlidingDoorTransom) Then
                If objAnswer.BackendName = "Chutney" Then
                    arList.Add("Chutney")
                End If
                If objAnswer.BackendName = "Hartford Green" Then
                    arList.Add("Hartford Green")
                End If
                If objAnswer.BackendName = "Hartford Green Exterior w/ White Interior" Then
                    arList.Add("Hartford Green Exterior w/ White Interior")
                End If
                If objAnswer.BackendName = "White Exterior w/ Hartford Green Interior" Then
                    arList.Add("White Exterior w/ Hartford Green Interior")
                End If
            End If

            If strTempFinish = "5/8"" Flat Bi-Color" Then
                ' For this finish these seven combinations are hidden unconditionally, even if the
                ' table or an earlier rule showed them.
                Select Case objAnswer.BackendName
                    Case "Black Exterior w/ Sand Interior", "Rustic Exterior w/ Sand Interior", "Sand Exterior w/ Black Interior", _
                         "Sand Exterior w/ Cherry Interior", "Sand Exterior w/ Rustic Interior", "White Exterior w/ Rustic Interior", _
                         "White Exterior w/ Black Interior"
                        objAnswer.Visible = False
                End Select
            End If

        Next

        'For some reason interior unification or default value unification does not hide the colors
        If Not TempColor.CurrentAnswer Is Nothing Then
            ' AndAlso keeps the list search from running when the current answer is hidden.
            ' AnsweredBy is set to 0 only when the current answer is both still visible and named
            ' in arList. A hidden current answer, or one not collected, keeps its AnsweredBy
            ' value.
            If TempColor.CurrentAnswer.Visible = True AndAlso arList.Contains(TempColor.CurrentAnswerBackendName) Then
                TempColor.AnsweredBy = 0
            End If

        End If

        ' This call runs even when there is no current answer. It receives the final visibility
        ' state and the full collected list, including any repeated names.
        ValidateInternalAnswers(SourceWindow, TempColor, arList)
    End Sub


#End Region


End Class
