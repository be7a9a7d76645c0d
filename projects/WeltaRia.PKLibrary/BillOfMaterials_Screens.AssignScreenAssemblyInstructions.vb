' Builds the screen assembly instructions for one window and copies them onto every part of the
' screen assembly. The method first reads the window's questions and product flags. For
' stand-alone component-parts screens it overrides those values from the component product and
' series answers. When a real screen is present, it rounds the opening width, height and crossbar
' values and records each one in decimal and fractional form, along with finish, colour, model and
' fastener details. Each part then gets its own copy of every assembly instruction, with vinyl
' colour overrides, a part code, a screen location and a default quantity.
Imports TormeVex
Imports WeltaRia

Partial Public Class BillOfMaterials_Screens
    Inherits VSAPKLibrary

#Region "Instructions"

    ''' <summary>
    ''' Writes into oAssembly.Instructions and each oAssembly.Parts item, and also into the window's
    ''' first multilevel BOM when one exists; nothing is returned.
    ''' </summary>
    Private Sub AssignScreenAssemblyInstructions(ByVal oWindow As AWindow, _
                                                                     ByVal oAssembly As MultilevelBom)

        Dim bIsVinyl As Boolean
        Dim bIsLatitude As Boolean
        Dim bIsForgent As Boolean
        Dim bIsCasement As Boolean
        Dim bIsAwning As Boolean
        Dim bIsSingleSlider As Boolean
        Dim bIsTripleSlider As Boolean
        Dim bIsPictureSlider As Boolean
        Dim bIsTripleSliding As Boolean
        Dim bIsQuadSliding As Boolean
        Dim bIsFoldingDoorOrWindow As Boolean
        Dim bIsExteriorDoor As Boolean
        Dim bIsWoodScreen As Boolean
        Dim bIsOnDev As Boolean
        Dim bIsStandAloneComponentParts As Boolean

        Dim sAssemblyName As String = oAssembly.Name
        ' The first multilevel BOM of the window may be Nothing, so every write to it below is
        ' guarded; only the OSM width, height and combined OSM instructions are mirrored there.
        Dim oWindowBOM As CommonLibrary.MultilevelBom = oWindow.MultiLevelBOM(0)

        Dim sMeshType As String
        Dim sMeshTypeValue As String
        Dim sScreenColor As String
        Dim sScreenSeries As String

        Dim sBackEndValue As String
        Dim sSeries As String
        Dim sComponentProduct As String

        ' The "Screen" answer acts as the mesh type for the skip test and the wrap-screen and
        ' retractable tests below, while "Mesh Type" is read but not used later.
        sMeshType = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, _
                                                                     "Hardware-Accessories", _
                                                                     "Screen")

        sMeshTypeValue = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, _
                                                                          "Hardware-Accessories", _
                                                                          "Mesh Type")

        sScreenColor = CSSharedFunctions.CustomString("ReturnScreenColor", Nothing, oWindow)
        sScreenSeries = oWindow.SeriesName.ToString

        ' sBackEndValue and sSeries feed the vinyl mesh-operation choice in the part loop, where
        ' sSeries is matched against "SlidingDoor" and "QuadSlidingDoor".
        sBackEndValue = CSSharedFunctions.CustomString("ReturnProductTreeName", Nothing, oWindow)
        sSeries = oWindow.ProductType.ToString

        'Unit Type and Sliding Type determined by BuildType previously here-
        'the BuildType is no longer to be used, Dec 06

        bIsVinyl = CSSharedFunctions.CC_IsVinyl(oWindow)
        bIsLatitude = CSSharedFunctions.CC_IsLatitude(oWindow)
        bIsForgent = CSSharedFunctions.CC_IsForgent(oWindow)
        bIsCasement = CSSharedFunctions.CC_IsCasement(oWindow)
        bIsAwning = CSSharedFunctions.CC_IsAwning(oWindow)
        bIsSingleSlider = CSSharedFunctions.CC_IsSingleSlider(oWindow)
        bIsTripleSlider = CSSharedFunctions.CC_IsTripleSlider(oWindow)
        bIsPictureSlider = CSSharedFunctions.CC_IsPictureSlider(oWindow)
        bIsTripleSliding = CSSharedFunctions.CC_IsTripleSliding(oWindow)
        bIsQuadSliding = CSSharedFunctions.CC_IsQuadSliding(oWindow)
        bIsFoldingDoorOrWindow = CSSharedFunctions.CC_IsFoldingDoorOrWindow(oWindow)
        bIsExteriorDoor = CSSharedFunctions.CC_IsExteriorDoor(oWindow)
        bIsWoodScreen = CSSharedFunctions.CC_IsWoodScreen(oWindow)
        bIsOnDev = CSSharedFunctions.CC_IsUserOnDevServer(oWindow)

        ' Stand-alone component-parts screens have no full unit configuration, so the flags
        ' computed above are supplemented from the component answers in the block that follows.
        bIsStandAloneComponentParts = CSSharedFunctions.CC_IsStandAloneComponentPartsScreen(oWindow)

        If bIsStandAloneComponentParts Then
            sComponentProduct = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, _
                                                                                 "Component Parts", _
                                                                                 "Component Product")
            sScreenSeries = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, _
                                                                            "Component Parts", _
                                                                            "Component Series")
            ' sMeshType starts as the full component product text and is only narrowed when one of
            ' the screen kinds below is found, so the skip test and the wrap-screen test then run
            ' against the product name.
            sMeshType = sComponentProduct
            sBackEndValue = sComponentProduct

            'Return the proper value
            If sBackEndValue.Contains("Awning") Then
                sBackEndValue = "Awnings"
            ElseIf sBackEndValue.Contains("Casement") Then
                sBackEndValue = "Casement"
            End If
            'Produt series will be used to determine if it's a proper assembly

            sSeries = sComponentProduct

            ' These checks can only switch flags on, never off, so a flag already true from the
            ' CC_ functions stays true whatever the component series is.
            If sScreenSeries = "Latitude Series" Then
                bIsLatitude = True
            End If
            If sScreenSeries = "Forgent Series" Then
                bIsForgent = True
            End If

            If sScreenSeries = "Latitude Series" Or sScreenSeries = "Windquest Series" _
                Or sScreenSeries = "Teutonic Series" Or sScreenSeries = "Forgent Series" Then
                bIsVinyl = True
            End If


            ' Contains is case-sensitive and the tests are independent, so a product name holding
            ' several phrases sets several flags.
            If sComponentProduct.Contains("Single Slider") Then
                bIsSingleSlider = True
            End If
            If sComponentProduct.Contains("Triple Slider") Then
                bIsTripleSlider = True
            End If
            If sComponentProduct.Contains("Picture Slider") Then
                bIsPictureSlider = True
            End If

            If sComponentProduct.Contains("Casement") Then
                bIsCasement = True
            End If
            If sComponentProduct.Contains("Awning") Then
                bIsAwning = True
            End If
            If sComponentProduct.Contains("Quad Sliding Window") Then
                bIsQuadSliding = True
            End If
            If sComponentProduct.Contains("Exterior Door") Then
                bIsExteriorDoor = True
            End If
            If sComponentProduct.Contains("Folding Door") Or sComponentProduct.Contains("Folding Window") Then
                bIsFoldingDoorOrWindow = True
            End If

            ' Checked in order, so a product containing both "Swinging Screen" and "Half Screen"
            ' ends up as "Swinging Screen".
            If sComponentProduct.Contains("Swinging Screen") Then
                sMeshType = "Swinging Screen"
            ElseIf sComponentProduct.Contains("Retractable Screen") Then
                sMeshType = "Retractable Screen"
            ElseIf sComponentProduct.Contains("Half Screen") Then
                sMeshType = "Half Screen"
            End If
        End If

        'set the default rounding 
        Dim decimalRound As Single = 0.015625 '1/64
        ' Fractional output uses 1/64 in every case, while decimalRound may be changed below; both
        ' feed GeneralMath with the chosen direction.
        Dim fractionalRound As Single = 0.015625 '1/64
        ' Down is the default direction for the OSM sizes; only the case below switches it to Up.
        Dim dir As CommonLibrary.GeneralMath.RoundDirection = CommonLibrary.GeneralMath.RoundDirection.Down


        If bIsFoldingDoorOrWindow Then
            decimalRound = 0.0001 'nearest whole will be handled at the push level as to happen once per common
        End If

        ' The direction only flips when all three conditions hold together: VistaLuxe series,
        ' swinging screen and exterior door.
        If sScreenSeries = "VistaLuxe Collection" And sMeshType = "Swinging Screen" And bIsExteriorDoor Then
            dir = CommonLibrary.GeneralMath.RoundDirection.Up
        End If
        'if this is the VistaLuxe collection, then the osm will be different than Forgent or regular slider cuz the
        'height for swinging screens can not exceed 99 7/8

        If Not (sMeshType = "" Or sMeshType.Contains("Prep") Or sMeshType.Contains("No Screen")) Then

            Dim sAssemblyString As String
            Dim decScratchXbar As Single
            Dim decScratchOSMH As Single
            Dim decScratchOSMW As Single
            Dim oScreenOSM_W_Inst As MultilevelBomInstruction
            Dim oScreenOSM_H_Inst As MultilevelBomInstruction
            Dim oScreenOSM_H_Inst_Fractional As MultilevelBomInstruction
            Dim oScreenOSM_W_Inst_Fractional As MultilevelBomInstruction
            Dim sScreenW_Fractional As String
            Dim fScreenW_Fractional As Single
            Dim sScreenH_Fractional As String
            Dim fScreenH_Fractional As Single

            sAssemblyString = ""

            ' The width comes from the "ReturnScreenOSMW" custom value, evaluated against the
            ' parent common and this window, and is then snapped to decimalRound in the chosen
            ' direction.
            decScratchOSMW = CSSharedFunctions.CustomValue("ReturnScreenOSMW", oWindow.ParentCommon, oWindow)
            decScratchOSMW = CommonLibrary.GeneralMath.Round(decScratchOSMW, decimalRound, dir)

            ' The rounded Single is stored as text, so the later IsNumeric and CSng calls parse
            ' that text back for the fractional form.
            oScreenOSM_W_Inst = New MultilevelBomInstruction("Screen OSM Width", CStr(decScratchOSMW))

            oAssembly.Instructions.Add(oScreenOSM_W_Inst)
            If Not oWindowBOM Is Nothing Then
                oWindowBOM.Instructions.Add(oScreenOSM_W_Inst)
            End If

            ' The fractional width and the " X " separator are only appended when the stored text
            ' parses as a number, so a non-numeric value drops the width from the combined OSM
            ' string entirely.
            If IsNumeric(oScreenOSM_W_Inst.Value) Then
                fScreenW_Fractional = CSng(oScreenOSM_W_Inst.Value)
                ' Chr(34) is the double-quote inch mark appended after the fraction text.
                sScreenW_Fractional = CommonLibrary.GeneralMath.ConvertDecimalToFraction(fScreenW_Fractional, fractionalRound, dir) & Chr(34)

                oScreenOSM_W_Inst_Fractional = New MultilevelBomInstruction(oScreenOSM_W_Inst.Name & " (Fractional Inches)", sScreenW_Fractional)
                oAssembly.Instructions.Add(oScreenOSM_W_Inst_Fractional)
                If Not oWindowBOM Is Nothing Then
                    oWindowBOM.Instructions.Add(oScreenOSM_W_Inst_Fractional)
                End If
                sAssemblyString = sAssemblyString & sScreenW_Fractional & " X "

            End If

            ' The height follows the same round-then-store path as the width, using the same
            ' decimalRound and direction.
            decScratchOSMH = CSSharedFunctions.CustomValue("ReturnScreenOSMH", oWindow.ParentCommon, oWindow)
            decScratchOSMH = CommonLibrary.GeneralMath.Round(decScratchOSMH, decimalRound, dir)


            oScreenOSM_H_Inst = New MultilevelBomInstruction("Screen OSM Height", CStr(decScratchOSMH))
            oAssembly.Instructions.Add(oScreenOSM_H_Inst)
            If Not oWindowBOM Is Nothing Then
                oWindowBOM.Instructions.Add(oScreenOSM_H_Inst)
            End If

            ' The crossbar value is read here but only rounded and range-checked after the
            ' combined OSM instruction is written.
            decScratchXbar = CSSharedFunctions.CustomValue("ReturnScreenXBar", oWindow.ParentCommon, oWindow)

            If IsNumeric(oScreenOSM_H_Inst.Value) Then
                fScreenH_Fractional = CSng(oScreenOSM_H_Inst.Value)
                sScreenH_Fractional = CommonLibrary.GeneralMath.ConvertDecimalToFraction(fScreenH_Fractional, fractionalRound, dir) & Chr(34)

                oScreenOSM_H_Inst_Fractional = New MultilevelBomInstruction(oScreenOSM_H_Inst.Name & " (Fractional Inches)", sScreenH_Fractional)
                oAssembly.Instructions.Add(oScreenOSM_H_Inst_Fractional)
                If Not oWindowBOM Is Nothing Then
                    oWindowBOM.Instructions.Add(oScreenOSM_H_Inst_Fractional)
                End If
                ' The combined string reads as the fractional width, then " X ", then the
                ' fractional height, each ending in an inch mark; if the height is not numeric
                ' only the width part remains.
                sAssemblyString = sAssemblyString & sScreenH_Fractional
            End If


            ' The combined "Screen OSM" instruction goes to both the screen assembly and the
            ' window BOM, unlike the crossbar instructions, which stay on the assembly only.
            AddNewAssembyInstruction(oAssembly, "Screen OSM", sAssemblyString)
            If Not oWindowBOM Is Nothing Then
                AddNewAssembyInstruction(oWindowBOM, "Screen OSM", sAssemblyString)
            End If

            'does it really need to be rounded using the decimal round value given this can either be up or down??
            If decScratchXbar > 0 And decScratchXbar < 999 Then
                ' Always rounds down at decimalRound, independent of the direction chosen for the
                ' OSM sizes.
                decScratchXbar = CommonLibrary.GeneralMath.Round(decScratchXbar, decimalRound, CommonLibrary.GeneralMath.RoundDirection.Down)
                Dim oCrossBarLocation_Inst As MultilevelBomInstruction
                oCrossBarLocation_Inst = New MultilevelBomInstruction("Crossbar Location", CStr(decScratchXbar))
                oAssembly.Instructions.Add(oCrossBarLocation_Inst)

                If IsNumeric(oCrossBarLocation_Inst.Value) Then
                    Dim fCrossBarLocation_Fractional As Single = CSng(oCrossBarLocation_Inst.Value)
                    Dim sCrossBarLocation_Fractional As String = CommonLibrary.GeneralMath.ConvertDecimalToFraction(fCrossBarLocation_Fractional, fractionalRound, CommonLibrary.GeneralMath.RoundDirection.Down) & Chr(34)

                    Dim oCrossBarLocation_Inst_Fractional As New MultilevelBomInstruction(oCrossBarLocation_Inst.Name & " (Fractional Inches)", sCrossBarLocation_Fractional)
                    oAssembly.Instructions.Add(oCrossBarLocation_Inst_Fractional)
                End If
            Else
                ' A custom crossbar answer is written verbatim into both the decimal and the
                ' fractional instruction, with no rounding or inch mark added.
                If CommonConstants.GetQuestionCurrentBackEndValue(oWindow, "Component Parts", "Cross Bar Location").Contains("Custom") Then
                    Dim sSpecialCrossBarLocation As String = oWindow.QuestionGroups("Component Parts").Questions("Special Cross Bar Location").CurrentStringValue.ToString
                    Dim oCrossBarLocation_Inst_Custom As New MultilevelBomInstruction("Crossbar Location", sSpecialCrossBarLocation)
                    oAssembly.Instructions.Add(oCrossBarLocation_Inst_Custom)
                    Dim oCrossBarLocation_Inst_Fractional As New MultilevelBomInstruction(oCrossBarLocation_Inst_Custom.Name & " (Fractional Inches)", sSpecialCrossBarLocation)
                    oAssembly.Instructions.Add(oCrossBarLocation_Inst_Fractional)
                Else
                    ' Writing "N/A" keeps both crossbar instruction names present on every screen
                    ' assembly that reaches this point.
                    Dim oCrossBarLocation_Inst_Custom As New MultilevelBomInstruction("Crossbar Location", "N/A")
                    oAssembly.Instructions.Add(oCrossBarLocation_Inst_Custom)
                    Dim oCrossBarLocation_Inst_Fractional As New MultilevelBomInstruction(oCrossBarLocation_Inst_Custom.Name & " (Fractional Inches)", "N/A")
                    oAssembly.Instructions.Add(oCrossBarLocation_Inst_Fractional)
                End If
            End If


            Dim sFinish As String
            Dim sInFinish As String
            ' sFinish is also read by the screen colour test below, so it matters for non-wood
            ' screens even though only wood screens get a "Screen Finish" instruction.
            sFinish = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Species-Finish-Color", "Screen Finish")
            sInFinish = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Species-Finish-Color", "Interior Frame Finish")
            If bIsWoodScreen Then
                ' A wood screen with no screen finish inherits the interior frame finish, unless
                ' that finish is "Unfinished".
                If sInFinish <> "Unfinished" AndAlso sFinish = "" Then
                    sFinish = sInFinish
                End If
                Dim oScreenFinishInstruction As New MultilevelBomInstruction("Screen Finish", sFinish)
                oAssembly.Instructions.Add(oScreenFinishInstruction)
            End If

            ' A "Screen Color" already on the assembly is left in place; otherwise a wrap screen
            ' is given its mesh type as colour only when unfinished or blank, and a wrap screen
            ' with a finish gets no colour instruction at all.
            If oAssembly.Instructions("Screen Color") Is Nothing Then
                If sMeshType.Contains("Wrap Screen") And (sFinish = "" Or sFinish = "Unfinished") Then
                    Dim oMeshTypeInstruction As New MultilevelBomInstruction("Screen Color", sMeshType)
                    oAssembly.Instructions.Add(oMeshTypeInstruction)
                ElseIf Not sMeshType.Contains("Wrap Screen") Then
                    Dim oScreenColorInstruction As New MultilevelBomInstruction("Screen Color", sScreenColor)
                    oAssembly.Instructions.Add(oScreenColorInstruction)
                End If
            End If


            ' Reverse operation is recorded only for Latitude single sliders, and only when the
            ' answer is non-empty.
            If bIsSingleSlider And bIsLatitude Then
                Dim sReverseOperation As String
                Dim oReverseOperationInstruction As MultilevelBomInstruction
                sReverseOperation = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Reverse Operation")
                If sReverseOperation <> "" Then
                    oReverseOperationInstruction = New MultilevelBomInstruction("Reverse Operation", sReverseOperation)
                    oAssembly.Instructions.Add(oReverseOperationInstruction)
                End If
            End If

            '---------Unit Model---------------
            If bIsForgent And (bIsCasement Or bIsAwning) Then
                Dim sModel As String
                Dim oModelInstruction As MultilevelBomInstruction
                sModel = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Model")
                If sModel <> "" Then
                    oModelInstruction = New MultilevelBomInstruction("Model", sModel)
                    oAssembly.Instructions.Add(oModelInstruction)
                End If
            End If


            Dim sPlungerLocation_LeftInst As String
            Dim sPlungerLocation_LeftInst2 As String
            Dim sPlungerLocation_RightInst As String
            Dim sPlungerLocation_RightInst2 As String
            Dim sPlungerLocation_TopInst As String
            Dim sPlungerLocation_TopInst2 As String

            '-----Plunger Location for Base on Win --------
            If bIsStandAloneComponentParts Then
                Dim sPinOSVLocation As String
                Dim oPlungerLocation_LeftInst As MultilevelBomInstruction
                Dim oPlungerLocation_LeftInst2 As MultilevelBomInstruction
                Dim oPlungerLocation_RightInst As MultilevelBomInstruction
                Dim oPlungerLocation_RightInst2 As MultilevelBomInstruction
                Dim oPlungerLocation_TopInst As MultilevelBomInstruction
                Dim oPlungerLocation_TopInst2 As MultilevelBomInstruction

                ' Custom plunger and pin positions are taken only when this answer is exactly
                ' "Specify/Custom Location"; otherwise all six fastener instructions keep "N/A".
                sPinOSVLocation = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Component Parts", "Plunger/Pin Location")

                ' Defaults make sure all six fastener instructions are written even when a
                ' question is missing, hidden or unanswered.
                sPlungerLocation_LeftInst = "N/A"
                sPlungerLocation_LeftInst2 = "N/A"
                sPlungerLocation_RightInst = "N/A"
                sPlungerLocation_RightInst2 = "N/A"
                sPlungerLocation_TopInst = "N/A"
                sPlungerLocation_TopInst2 = "N/A"

                If sPinOSVLocation = "Specify/Custom Location" AndAlso Not oWindow.QuestionGroups("Component Parts") Is Nothing Then
                    ' Each question is used only if it exists, has a current value and is visible,
                    ' so a stale answer on a hidden question still yields "N/A".
                    If Not oWindow.QuestionGroups("Component Parts").Questions("Left Side OSV - Top Plunger Location") Is Nothing Then
                        If Not oWindow.QuestionGroups("Component Parts").Questions("Left Side OSV - Top Plunger Location").CurrentStringValue Is Nothing Then
                            If oWindow.QuestionGroups("Component Parts").Questions("Left Side OSV - Top Plunger Location").Visible Then
                                sPlungerLocation_LeftInst = oWindow.QuestionGroups("Component Parts").Questions("Left Side OSV - Top Plunger Location").CurrentStringValue.ToString
                            End If
                        End If
                    End If
                    If Not oWindow.QuestionGroups("Component Parts").Questions("Left Side OSV - Bottom Plunger Location") Is Nothing Then
                        If Not oWindow.QuestionGroups("Component Parts").Questions("Left Side OSV - Bottom Plunger Location").CurrentStringValue Is Nothing Then
                            If oWindow.QuestionGroups("Component Parts").Questions("Left Side OSV - Bottom Plunger Location").Visible Then
                                sPlungerLocation_LeftInst2 = oWindow.QuestionGroups("Component Parts").Questions("Left Side OSV - Bottom Plunger Location").CurrentStringValue.ToString
                            End If
                        End If
                    End If
                    If Not oWindow.QuestionGroups("Component Parts").Questions("Right Side OSV - Top Plunger Location") Is Nothing Then
                        If Not oWindow.QuestionGroups("Component Parts").Questions("Right Side OSV - Top Plunger Location").CurrentStringValue Is Nothing Then
                            If oWindow.QuestionGroups("Component Parts").Questions("Right Side OSV - Top Plunger Location").Visible Then
                                sPlungerLocation_RightInst = oWindow.QuestionGroups("Component Parts").Questions("Right Side OSV - Top Plunger Location").CurrentStringValue.ToString
                            End If
                        End If
                    End If
                    If Not oWindow.QuestionGroups("Component Parts").Questions("Right Side OSV - Bottom Plunger Location") Is Nothing Then
                        If Not oWindow.QuestionGroups("Component Parts").Questions("Right Side OSV - Bottom Plunger Location").CurrentStringValue Is Nothing Then
                            If oWindow.QuestionGroups("Component Parts").Questions("Right Side OSV - Bottom Plunger Location").Visible Then
                                sPlungerLocation_RightInst2 = oWindow.QuestionGroups("Component Parts").Questions("Right Side OSV - Bottom Plunger Location").CurrentStringValue.ToString
                            End If
                        End If
                    End If

                    If Not oWindow.QuestionGroups("Component Parts").Questions("Screen Pin Location-Left OSV") Is Nothing Then
                        If Not oWindow.QuestionGroups("Component Parts").Questions("Screen Pin Location-Left OSV").CurrentStringValue Is Nothing Then
                            If oWindow.QuestionGroups("Component Parts").Questions("Screen Pin Location-Left OSV").Visible Then
                                sPlungerLocation_TopInst = oWindow.QuestionGroups("Component Parts").Questions("Screen Pin Location-Left OSV").CurrentStringValue.ToString
                            End If
                        End If
                    End If

                    If Not oWindow.QuestionGroups("Component Parts").Questions("Screen Pin Location-Right OSV") Is Nothing Then
                        If Not oWindow.QuestionGroups("Component Parts").Questions("Screen Pin Location-Right OSV").CurrentStringValue Is Nothing Then
                            If oWindow.QuestionGroups("Component Parts").Questions("Screen Pin Location-Right OSV").Visible Then
                                sPlungerLocation_TopInst2 = oWindow.QuestionGroups("Component Parts").Questions("Screen Pin Location-Right OSV").CurrentStringValue.ToString
                            End If
                        End If
                    End If

                End If

                ' All six fastener instructions are added for every stand-alone component screen,
                ' whether or not a custom location was chosen.
                oPlungerLocation_LeftInst = New MultilevelBomInstruction("Fastener Special Location Left 1", sPlungerLocation_LeftInst)
                oAssembly.Instructions.Add(oPlungerLocation_LeftInst)

                oPlungerLocation_LeftInst2 = New MultilevelBomInstruction("Fastener Special Location Left 3", sPlungerLocation_LeftInst2)
                oAssembly.Instructions.Add(oPlungerLocation_LeftInst2)

                oPlungerLocation_RightInst = New MultilevelBomInstruction("Fastener Special Location Right 1", sPlungerLocation_RightInst)
                oAssembly.Instructions.Add(oPlungerLocation_RightInst)

                oPlungerLocation_RightInst2 = New MultilevelBomInstruction("Fastener Special Location Right 3", sPlungerLocation_RightInst2)
                oAssembly.Instructions.Add(oPlungerLocation_RightInst2)

                oPlungerLocation_TopInst = New MultilevelBomInstruction("Fastener Special Location Top 1", sPlungerLocation_TopInst)
                oAssembly.Instructions.Add(oPlungerLocation_TopInst)

                oPlungerLocation_TopInst2 = New MultilevelBomInstruction("Fastener Special Location Top 2", sPlungerLocation_TopInst2)
                oAssembly.Instructions.Add(oPlungerLocation_TopInst2)

            End If

        End If

        ' oInstructions is the assembly's own list; the loop adds only to part lists, so this list
        ' is not changed while it is being enumerated.
        Dim oInstructions As MultilevelBomInstructionList = oAssembly.Instructions

        ' Each part gets fresh copies of the assembly instructions, so the vinyl overrides below
        ' change only the part's copy and never the assembly's value; with no parts nothing is
        ' written.
        For Each oPart As MultilevelBomPart In oAssembly.Parts

            For Each oInstruction As MultilevelBomInstruction In oInstructions
                Dim oPartInstruction As New MultilevelBomInstruction(oInstruction.Name, oInstruction.Value)

                'for vinyl manawa we have new rules for screen color, if the screen is coated in manawa then
                'the screen color should be listed as third any of the screen below.
                'Manawa - screen coated in manawa, diff color on both sides
                '1st third - manawa white/beige, outdoor charcoal
                '2nd third - manawa white/beige, outdoor white/beige
                '3rd thier - manawa white/beige, manawa white/beige

                If bIsVinyl And (oInstruction.Name = "Screen Color" Or oInstruction.Name = "Mesh Type") Then
                    Dim sMeshOperation As String 'only applies if vinyl with manawa screen coated
                    ' The operation is "Door Screen" for Latitude sliding doors and
                    ' "Casement/Awning Screen" for Latitude casements or awnings; every other
                    ' vinyl unit, including any non-Latitude series, stays "Window Screen".
                    sMeshOperation = "Window Screen"
                    If sScreenSeries = "Latitude Series" And sSeries.Contains("SlidingDoor") Then
                        sMeshOperation = "Door Screen"
                    ElseIf sScreenSeries = "Latitude Series" And (sBackEndValue = "Casement" Or sBackEndValue = "Awnings") Then
                        sMeshOperation = "Casement/Awning Screen"
                    End If
                    Dim bIsCoatedInManawa As Boolean
                    ' Evaluated again for every matching instruction of every part, against the
                    ' same window.
                    bIsCoatedInManawa = CSSharedFunctions.CC_IsScreenCoatedInManawa(oWindow)
                    ' Coated window and casement/awning screens show "Custom", while coated door
                    ' screens map to White for Abalone, Alabaster or Natural Cotton and to Beige
                    ' for any other colour.
                    If bIsCoatedInManawa And oPartInstruction.Name = "Screen Color" Then
                        If sMeshOperation = "Window Screen" Or sMeshOperation = "Casement/Awning Screen" Then
                            oPartInstruction.Value = "Custom"
                        ElseIf sMeshOperation = "Door Screen" Then
                            If sScreenColor = "Abalone" Or sScreenColor = "Alabaster" Or sScreenColor = "Natural Cotton" Then
                                oPartInstruction.Value = "White"
                            Else
                                oPartInstruction.Value = "Beige"
                            End If
                        Else
                            oPartInstruction.Value = "Custom"
                        End If
                    End If

                    Dim bOKForMeshToBePrinted As Boolean = True
                    ' Coated window and casement/awning screens have their "Mesh Type" copy
                    ' replaced by "No Mesh"; coated door screens keep their mesh type.
                    If bIsCoatedInManawa AndAlso (sMeshOperation = "Window Screen" Or sMeshOperation = "Casement/Awning Screen") Then
                        bOKForMeshToBePrinted = False
                    End If

                    If oInstruction.Name = "Mesh Type" AndAlso bOKForMeshToBePrinted = False Then
                        oPartInstruction.Value = "No Mesh"
                    End If
                End If

                oPart.Instructions.Add(oPartInstruction)
            Next
            Dim sScreenLocation As String

            ' Folding units and retractable screens get no part-code instruction; they still
            ' receive the screen location and quantity below.
            If Not bIsFoldingDoorOrWindow And sMeshType <> "Retractable Screen" Then

                Dim sScreenPartCode As String = CSSharedFunctions.CustomString("Return15DigitScreenPart", oWindow.ParentCommon, oWindow)
                Dim sScreenName As String = "Screen"
                ' VB's And binds tighter than Or, so this reads as vinyl triple slider, or any
                ' triple sliding unit, or a quad sliding half screen.
                If bIsVinyl And bIsTripleSlider Or bIsTripleSliding Or bIsQuadSliding And sMeshType = "Half Screen" Then
                    sScreenName = "Left Screen"
                End If

                ' The part code is added when the assembly is "Screen", or when the unit is vinyl,
                ' triple sliding or a quad half screen and the assembly is "Screen - Flanker Left".
                ' Vinyl exterior doors never get it.
                If (sAssemblyName = "Screen" Or ((bIsVinyl Or bIsTripleSliding Or bIsQuadSliding And sMeshType = "Half Screen") _
                    And sAssemblyName = "Screen - Flanker Left")) And Not (bIsVinyl And bIsExteriorDoor) Then
                    Dim oScreenPartCodeInstruction As New MultilevelBomInstruction("Screen Part Code (Testing Reference Only)", sScreenPartCode)
                    oPart.Instructions.Add(oScreenPartCodeInstruction)
                End If
                'here would also be the spot for adding the piece part information

                If (bIsVinyl And (bIsTripleSlider Or bIsPictureSlider) Or bIsTripleSliding Or bIsQuadSliding And sMeshType = "Half Screen") _
                    And sAssemblyName = "Screen - Flanker Right" Then
                    sScreenName = "Right Screen"
                    Dim sScreenPartCode2 As String = CSSharedFunctions.CustomString("Return15DigitScreenPart2", oWindow.ParentCommon, oWindow)
                    Dim oScreenPartCode2Instruction As New MultilevelBomInstruction("Screen Part Code (Testing Reference Only)", sScreenPartCode2)
                    oPart.Instructions.Add(oScreenPartCode2Instruction)

                ElseIf sSeries = "QuadSlidingDoor" And sAssemblyName = "Screen - w/Astragal" Then
                    sScreenName = "Screen w/Astragal"
                    Dim sScreenPartCode2 As String = CSSharedFunctions.CustomString("Return15DigitScreenPart2", oWindow.ParentCommon, oWindow)
                    Dim oScreenPartCode2Instruction As New MultilevelBomInstruction("Screen Part Code (Testing Reference Only)", sScreenPartCode2)
                    oPart.Instructions.Add(oScreenPartCode2Instruction)
                End If
            End If
            ' Branches are tested in order and the first match wins; a vinyl quad sliding door
            ' screen other than the astragal one is set to "N/A" explicitly, the same as the
            ' default.
            sScreenLocation = "N/A"

            ' These flanker conditions match the part-code conditions above, so a right flanker
            ' that gets the second part code is also located as "Flanker Right".
            If (bIsVinyl And (bIsTripleSlider Or bIsPictureSlider) Or bIsTripleSliding Or bIsQuadSliding And sMeshType = "Half Screen") _
                     And sAssemblyName = "Screen - Flanker Left" Then
                sScreenLocation = "Flanker Left"

            ElseIf (bIsVinyl And (bIsTripleSlider Or bIsPictureSlider) Or bIsTripleSliding Or bIsQuadSliding And sMeshType = "Half Screen") _
                        And sAssemblyName = "Screen - Flanker Right" Then
                sScreenLocation = "Flanker Right"

            ElseIf bIsVinyl And sSeries = "QuadSlidingDoor" And sAssemblyName = "Screen - w/Astragal" Then
                sScreenLocation = "Screen - With Astragal"

            ElseIf bIsVinyl And sSeries = "QuadSlidingDoor" And sAssemblyName.Contains("Screen") Then
                sScreenLocation = "N/A"

            ElseIf bIsFoldingDoorOrWindow And sAssemblyName = "Screen - Left" Then
                sScreenLocation = "Left"
            ElseIf bIsFoldingDoorOrWindow And sAssemblyName = "Screen - Right" Then
                sScreenLocation = "Right"
            End If

            Dim oScreenLocation_Inst As MultilevelBomInstruction
            ' Every part receives a "Screen Location", with "N/A" when no branch matched.
            oScreenLocation_Inst = New MultilevelBomInstruction("Screen Location", sScreenLocation)
            oPart.Instructions.Add(oScreenLocation_Inst)

            Dim oScreenOperation_Inst As MultilevelBomInstruction
            ' A quantity already copied from the assembly or set earlier on the part is kept; only
            ' parts without one get "1".
            If oPart.Instructions("Quantity") Is Nothing Then
                oScreenOperation_Inst = New MultilevelBomInstruction("Quantity", CStr(1))
                oPart.Instructions.Add(oScreenOperation_Inst)
            End If
        Next
    End Sub
#End Region

End Class
