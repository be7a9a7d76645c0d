' Decides whether the saddle option applies to a window and which answers the screen species,
' grille species, exterior bar material and interior bar material questions may show. Each
' Validate_ method returns early when its question is Nothing. It then reads current back-end
' answers from the Unit, Hardware-Accessories, Component Parts and Species-Finish-Color sections
' along with a set of CC_ flags, and changes the question's Visible flag or the visibility of its
' answers. Each method finally passes the question to ValidateCurrentQuestion. Later blocks inside
' a method can undo earlier ones, so the order of the blocks decides which answers end up visible.
Partial Public Class WindowQuestionFiltering_Species_Finish_Color
    Inherits VSAPKLibrary

    ''' <summary>
    ''' Returns True only when three things hold. The unit type must qualify: Complete Unit, Mull
    ''' Kit, Sash Only, Glass Only with a Fiberglass sash, or the component-parts saddle flag.
    ''' Neither panel-style lookup may answer "True". The panel must not be excluded. For example, a
    ''' Complete Unit whose lookups are not "True", with Panel Type Standard and No Glass, gives
    ''' False. The same unit with any other Panel With Glass value, and a panel style other than "10
    ''' (Flush Glazed)", gives True.
    ''' </summary>
    Private Function IsSaddleOptionNeeded(ByVal SourceWindow As AWindow) As Boolean

        ' Initialize variables
        Dim strUnit_PanelStyle As String
        Dim strUnit_PanelType As String
        Dim strUnit_PanelWithGlass As String
        Dim strUnit_UnitType As String
        Dim strUnit_SashMaterial As String
        Dim blnIsComponentPartsSaddle As Boolean
        Dim blnTWSide2Saddle As String
        Dim blnTWSaddle As String

        ' Get values of dependent questions
        strUnit_PanelStyle = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Panel Style", True, "")
        strUnit_PanelType = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Panel Type", True, "")
        strUnit_PanelWithGlass = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Panel With Glass", True, "")
        strUnit_UnitType = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Unit Type", True, "")
        strUnit_SashMaterial = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Sash Material", True, "")
        blnIsComponentPartsSaddle = CC_IsComponentPartsSaddle(SourceWindow)
        ' Both lookup results are strings compared with the literal "True" below, so any other
        ' result counts as not set.
        blnTWSide2Saddle = PK_LookupAttribute(SourceWindow, "95", strUnit_PanelStyle, "-", "-")
        blnTWSaddle = PK_LookupAttribute(SourceWindow, "127", strUnit_PanelStyle, "-", "-")

        ' Determine if Saddle Material should be asked

        If strUnit_UnitType = "Complete Unit" _
        Or strUnit_UnitType = "Mull Kit" _
        Or strUnit_UnitType = "Sash Only" _
        Or (strUnit_SashMaterial = "Fiberglass" And strUnit_UnitType = "Glass Only") _
        Or blnIsComponentPartsSaddle Then
            'ticket #2503; 23-May-2014; Remove saddle material for Side 2 Saddle
            'ticket #2685; 06-Jun-2014; Add additional condition to remove unit question
            If blnTWSide2Saddle = "True" Or blnTWSaddle = "True" Then
                ' The lookup check comes first, so it overrides the panel checks even for panel
                ' types that would otherwise get a saddle.
                IsSaddleOptionNeeded = False

            ElseIf (strUnit_PanelType = "Craftsman" Or strUnit_PanelType = "Rustic" _
                Or ((strUnit_PanelType = "Standard" Or strUnit_PanelType = "Deluxe") And strUnit_PanelWithGlass = "No Glass")) _
                Or strUnit_PanelStyle = "10 (Flush Glazed)" Then
                ' Craftsman and Rustic are excluded whatever the glass answer; Standard and Deluxe
                ' are excluded only when the answer is exactly "No Glass".
                IsSaddleOptionNeeded = False
            Else
                IsSaddleOptionNeeded = True
            End If

        Else
            ' Any other unit type never gets the saddle option, for example Glass Only with a sash
            ' material other than Fiberglass.
            IsSaddleOptionNeeded = False
        End If

    End Function


    ''' <summary>
    ''' The method only makes the question visible in the two show checks and only hides it in the
    ''' two Ultra Series checks. When no condition matches, the question keeps whatever visibility
    ''' it had on entry.
    ''' </summary>
    Private Sub Validate_ScreenSpecies(ByVal SourceWindow As AWindow, ByRef ScreenSpecies As WeltaRia.Question)

        If ScreenSpecies Is Nothing Then Exit Sub

        Dim blnIsStandAloneComponentPartsScreen As Boolean
        Dim blnIsVentingSidelite As Boolean
        Dim strUnit_Model As String
        Dim strUnit_UnitType As String
        Dim strComponentParts_ComponentProduct As String
        Dim strComponentParts_ComponentSeries As String
        Dim strHardwareAccessories_Screen As String

        Dim pnlParentWindow As WeltaRia.Window

        ' Find sash window
        pnlParentWindow = CType(SourceWindow, WeltaRia.Window)
        ' Climbs ParentWindow links until it reaches the topmost window, which has no parent; the
        ' CType above throws if SourceWindow is not a WeltaRia.Window.
        Do While Not pnlParentWindow.ParentWindow Is Nothing
            pnlParentWindow = pnlParentWindow.ParentWindow
        Loop

        strUnit_Model = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Model", True, "")
        strUnit_UnitType = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Unit Type", True, "")
        strHardwareAccessories_Screen = GetQuestionCurrentBackEndValue(SourceWindow, "Hardware-Accessories", "Screen", True, "")

        blnIsVentingSidelite = CC_IsVentingSidelite(SourceWindow)

        'Accessory Rebuild, 01/31/2014, IsStandAloneComponentPartsScreen
        blnIsStandAloneComponentPartsScreen = CC_IsStandAloneComponentPartsScreen(SourceWindow)

        strComponentParts_ComponentProduct = GetQuestionCurrentBackEndValue(SourceWindow, "Component Parts", "Component Product", True, "")
        strComponentParts_ComponentSeries = GetQuestionCurrentBackEndValue(SourceWindow, "Component Parts", "Component Series", True, "")


        '22-Jan-2013; Ticket :1305
        ' Show the Screen Species for Component Parts screen
        If (strUnit_Model.Contains("Push Out") Or strUnit_Model.Contains("Crank Out") Or strUnit_Model = "Sterling" Or blnIsVentingSidelite) And
            (strHardwareAccessories_Screen = "Swinging Screen" Or strHardwareAccessories_Screen = "Retractable Screen") _
                And strUnit_UnitType = "Screen Only" Then
            ' All three parts must hold: a model containing Push Out or Crank Out, exactly
            ' Sterling, or a venting sidelite; a Swinging or Retractable screen; and Unit Type
            ' Screen Only.
            ScreenSpecies.Visible = True
        End If

        ' Stand-alone component parts screens are judged only on Component Product and Component
        ' Series. The two hide checks run after the show check, so they win. For example, an Ultra
        ' Series product containing "Retractable Screen" and "Quad Sliding Window" is first made
        ' visible, then hidden.
        If blnIsStandAloneComponentPartsScreen Then

            ' Contains matches substrings, so a product naming a screen type is still excluded
            ' when its name also includes Folding Window or Door.
            If ((strComponentParts_ComponentProduct.Contains("Retractable Screen") _
            Or strComponentParts_ComponentProduct.Contains("Swinging Screen")) _
            And Not (strComponentParts_ComponentProduct.Contains("Folding Window") Or strComponentParts_ComponentProduct.Contains("Door"))) _
            And (strComponentParts_ComponentSeries = "Classic Series" Or strComponentParts_ComponentSeries = "Ultra Series" Or strComponentParts_ComponentSeries = "Heritage Series") Then

                ScreenSpecies.Visible = True
            End If


            'Ticket #2452
            'Ultra Series -  Retractable Screen where ComponentProduct = "Single Sliding Window"
            'or "Triple Sliding Window" or "Quad Sliding Window" - hide screen.                
            If strComponentParts_ComponentProduct.Contains("Retractable Screen") And strComponentParts_ComponentSeries = "Ultra Series" And
              (strComponentParts_ComponentProduct.Contains("Single Sliding Window") Or
               strComponentParts_ComponentProduct.Contains("Triple Sliding Window") Or
               strComponentParts_ComponentProduct.Contains("Quad Sliding Window")) Then
                ScreenSpecies.Visible = False
            End If
            'Ticket #2481
            'Ultra Series - Retractable Screen where ComponentProduct contains "Tilt Turn" - hide screen.
            If strComponentParts_ComponentProduct.Contains("Retractable Screen") And strComponentParts_ComponentSeries = "Ultra Series" And
                            strComponentParts_ComponentProduct.Contains("Tilt Turn") Then
                ScreenSpecies.Visible = False
            End If

        End If

        ' Runs after every visibility change above, so validation sees the final state of the
        ' question.
        ValidateCurrentQuestion(ScreenSpecies, Nothing)

    End Sub

    ''' <summary>
    ''' Only the Viewport model changes anything here: every answer is hidden and Pine alone is
    ''' shown again. For any other model the answers stay as they were.
    ''' </summary>
    Private Sub Validate_GrilleSpecies(ByVal SourceWindow As AWindow, ByRef GrilleSpecies As WeltaRia.Question)

        If GrilleSpecies Is Nothing Then Exit Sub

        Dim strUnit_UnitType As String
        Dim strUnit_Model As String
        strUnit_UnitType = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Unit Type", True, "")
        strUnit_Model = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Model", True, "")
        'Hide all Grille species for Viewport but Pine
        If strUnit_Model = "Viewport" Then
            GrilleSpecies.HideAllAnswers()
            'Defect#2766
            GrilleSpecies.Answers("Pine").Visible = True
        End If
        ValidateCurrentQuestion(GrilleSpecies, Nothing)


    End Sub

    ''' <summary>
    ''' Works in three ordered parts. Part 1 covers Performance Divided Lites or exterior PDL kits.
    ''' Part 2 moves an Aluminum answer to Metal for PDL kits. Part 3 narrows Vista Luxe PDL kits to
    ''' Metal. Each later part works on the state left by the one before it.
    ''' </summary>
    Private Sub Validate_ExteriorBarMaterial(ByVal SourceWindow As AWindow, ByRef ExteriorBarMaterial As WeltaRia.Question)

        If ExteriorBarMaterial Is Nothing Then Exit Sub

        Dim pnlParentWindow As WeltaRia.Window
        ' Find sash window
        pnlParentWindow = CType(SourceWindow, WeltaRia.Window)
        Do While Not pnlParentWindow.ParentWindow Is Nothing
            pnlParentWindow = pnlParentWindow.ParentWindow
        Loop

        Dim blnisExteriorPDLKit As Boolean
        Dim blnIsNewKDoorPanels As Boolean
        Dim blnIsVistaLuxe As Boolean

        Dim strUnit_SashMaterial As String
        Dim strUnit_UnitType As String
        Dim strUnit_PanelType As String
        Dim strUnit_PanelGrain As String
        Dim blnUserOnDevServer As Boolean

        strUnit_SashMaterial = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Sash Material", True, "")
        strUnit_UnitType = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Unit Type", True, "")
        strUnit_PanelType = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Panel Type", True, "")
        strUnit_PanelGrain = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Panel Grain", True, "")
        blnisExteriorPDLKit = CC_IsExteriorPDLKit(SourceWindow)
        blnIsNewKDoorPanels = CC_IsNewKDoorPanels(SourceWindow)
        blnIsVistaLuxe = CC_IsVistaLuxe(SourceWindow)
        blnUserOnDevServer = CC_IsUserOnDevServer(SourceWindow)


        'Part1
        If GetGrilleAppBackEndValue(SourceWindow) = "Performance Divided Lites" Or blnisExteriorPDLKit Then
            ' Show the Exterior Bar specie question if:
            '   - Sash Material answer = "Fiberglass"
            '   - Unit type is Complete Unit, Mull Kit, or Sash Only
            If ((strUnit_UnitType = "Complete Unit" Or strUnit_UnitType = "Mull Kit" Or strUnit_UnitType = "Sash Only") And strUnit_SashMaterial = "Fiberglass") Or blnisExteriorPDLKit Then
                ' The PDL kit flag shows the question whatever the sash material; otherwise it
                ' takes a Fiberglass sash together with one of the three unit types.
                ExteriorBarMaterial.Visible = True
            End If

            'Defect#2675; Metal is default answer for Vista Luxe. Do not let the metal answer filtered out.

            If blnisExteriorPDLKit Then
                ' Aluminum is hidden for PDL kits, but the fiberglass block below runs
                ' HideAllAnswers and then shows Aluminum again. A fiberglass PDL kit that is not a
                ' new K door panel therefore ends up with Aluminum, Pine and Red Oak visible.
                If ExteriorBarMaterial.Answers("Aluminum") IsNot Nothing Then
                    ExteriorBarMaterial.Answers("Aluminum").Visible = False
                End If
            End If

            ' Show the Exterior Bar materials that able to stained if:
            '   - Sash Material answer = "Fiberglass"        
            'Slab Door Rebuild; unit ExteriorBarMaterial
            If Not blnIsNewKDoorPanels Then
                If strUnit_SashMaterial = "Fiberglass" Then
                    ' Narrows the list to Aluminum, Pine and Red Oak; each is checked against
                    ' Nothing before it is shown, so a question lacking one of them shows only the
                    ' rest.
                    ExteriorBarMaterial.HideAllAnswers()

                    If ExteriorBarMaterial.Answers("Aluminum") IsNot Nothing Then
                        ExteriorBarMaterial.Answers("Aluminum").Visible = True
                    End If

                    If ExteriorBarMaterial.Answers("Pine") IsNot Nothing Then
                        ExteriorBarMaterial.Answers("Pine").Visible = True
                    End If

                    If ExteriorBarMaterial.Answers("Red Oak") IsNot Nothing Then
                        ExteriorBarMaterial.Answers("Red Oak").Visible = True
                    End If

                End If
            End If
        End If

        'Part 2: Default Hard Metal to Metal
        ' When ExterialBarMaterial is in Hard Metal -  if it can stained then servers will auto default value 0. This is why hard metal is change to metal.
        If blnisExteriorPDLKit AndAlso Not ExteriorBarMaterial.CurrentAnswer Is Nothing AndAlso ExteriorBarMaterial.CurrentAnswerBackendName = "Aluminum" Then
            ' Part 2 runs even without Performance Divided Lites. AndAlso stops before
            ' CurrentAnswerBackendName is read when there is no current answer. A PDL kit answered
            ' Aluminum moves to Metal only when a Metal answer exists; otherwise Aluminum stays
            ' selected.
            If ExteriorBarMaterial.Answers("Metal") IsNot Nothing Then
                ExteriorBarMaterial.CurrentAnswer = ExteriorBarMaterial.Answers("Metal")
            End If
        End If

        'Part 3 - metal product only for vista luxe
        ' for satin nickel changed made for 54521.
        ' Add the if condition and move up for 58316
        If blnIsVistaLuxe And blnisExteriorPDLKit Then
            ' Runs after Part 2, so an Aluminum answer has already moved to Metal, and Metal stays
            ' the only visible answer. When Metal is absent, every answer is left hidden.
            ExteriorBarMaterial.HideAllAnswers()
            If ExteriorBarMaterial.Answers("Metal") IsNot Nothing Then
                ExteriorBarMaterial.Answers("Metal").Visible = True
            End If

        End If

        ' Validation comes last so it sees the answers left visible by all three parts.
        ValidateCurrentQuestion(ExteriorBarMaterial, Nothing)

    End Sub

    'Adding interior bar material validate code to fix defect 54521 for vista luxe unit

    Private Sub Validate_InteriorBarMaterial(ByVal SourceWindow As AWindow, ByRef InteriorBarMaterial As WeltaRia.Question)

        ' Everything except the final validation happens only when the grille application is
        ' Performance Divided Lites. The question is made visible for the three unit types or the
        ' interior PDL kit flag, and in both cases only with a Fiberglass sash.
        If InteriorBarMaterial Is Nothing Then Exit Sub

        Dim pnlParentWindow As WeltaRia.Window
        ' Find sash window
        pnlParentWindow = CType(SourceWindow, WeltaRia.Window)
        Do While Not pnlParentWindow.ParentWindow Is Nothing
            pnlParentWindow = pnlParentWindow.ParentWindow
        Loop

        Dim blnIsKDoorSmooth As Boolean
        Dim blnIsNewKDoorPanels As Boolean
        Dim blnisInteriorPDLKit As Boolean
        Dim blnisComponentPartsPDLKit As Boolean

        Dim strUnit_SashMaterial As String
        Dim strUnit_UnitType As String
        Dim strUnit_PanelStyle As String
        Dim strSpeciesFinishColor_SaddleMaterial As String

        strUnit_SashMaterial = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Sash Material", True, "")
        strUnit_UnitType = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Unit Type", True, "")
        ' This variable holds the Panel Type answer, which the checks below compare with Standard,
        ' Rustic, Deluxe and Craftsman.
        strUnit_PanelStyle = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Panel Type", True, "")
        ' The saddle material read here selects which single wood species the bar material is
        ' limited to further down.
        strSpeciesFinishColor_SaddleMaterial = GetQuestionCurrentBackEndValue(SourceWindow, "Species-Finish-Color", "Saddle Material", True, "")
        blnIsKDoorSmooth = CC_IsKDoorSmooth(SourceWindow)
        blnIsNewKDoorPanels = CC_IsNewKDoorPanels(SourceWindow)
        blnisInteriorPDLKit = CC_IsInteriorPDLKit(SourceWindow)
        blnisComponentPartsPDLKit = CC_IsComponentPartsPDLKit(SourceWindow)

        If GetGrilleAppBackEndValue(SourceWindow) = "Performance Divided Lites" Then
            If (strUnit_UnitType = "Complete Unit" Or strUnit_UnitType = "Mull Kit" Or strUnit_UnitType = "Sash Only" Or blnisInteriorPDLKit) And strUnit_SashMaterial = "Fiberglass" Then
                InteriorBarMaterial.Visible = True
            End If

            ' For fiberglass sashes that are not new K door panels, Wood is always hidden. A Pine
            ' or Red Oak saddle then leaves only that species, unless the K door smooth flag is
            ' set. Any other saddle material keeps the remaining answers as they were.
            If Not InteriorBarMaterial Is Nothing And strUnit_SashMaterial = "Fiberglass" Then
                If Not blnIsNewKDoorPanels Then
                    'Defect #2427 - If it is a fiberglass standard door, we want wood validation to apply                                               
                    If InteriorBarMaterial.Answers("Wood") IsNot Nothing Then
                        InteriorBarMaterial.Answers("Wood").Visible = False
                    End If

                    If Not blnIsKDoorSmooth And strSpeciesFinishColor_SaddleMaterial = "Pine" Then
                        InteriorBarMaterial.HideAllAnswers()
                        'Show pine and red oak bar material
                        If InteriorBarMaterial.Answers("Pine") IsNot Nothing Then
                            InteriorBarMaterial.Answers("Pine").Visible = True
                        End If
                    ElseIf Not blnIsKDoorSmooth And strSpeciesFinishColor_SaddleMaterial = "Red Oak" Then
                        InteriorBarMaterial.HideAllAnswers()
                        'Show pine and red oak bar material
                        If InteriorBarMaterial.Answers("Red Oak") IsNot Nothing Then
                            InteriorBarMaterial.Answers("Red Oak").Visible = True
                        End If
                    End If

                ElseIf blnIsNewKDoorPanels Then
                    ' New K door panels of type Standard keep only Wood; other panel types are
                    ' handled by the check below.
                    If strUnit_PanelStyle = "Standard" Then
                        InteriorBarMaterial.HideAllAnswers()
                        'fiberglass standard door
                        InteriorBarMaterial.Answers.SetVisible(True, "Wood")
                    End If
                End If
            End If
            ' This check is not gated on Fiberglass. For new K door panels of type Rustic, Deluxe
            ' or Craftsman, every answer is hidden and none is shown again.
            If blnIsNewKDoorPanels And (strUnit_PanelStyle = "Rustic" Or strUnit_PanelStyle = "Deluxe" Or strUnit_PanelStyle = "Craftsman") Then
                InteriorBarMaterial.HideAllAnswers()
            End If
        End If

        ' Validation runs last, after every answer change above.
        ValidateCurrentQuestion(InteriorBarMaterial, Nothing)

    End Sub

End Class
