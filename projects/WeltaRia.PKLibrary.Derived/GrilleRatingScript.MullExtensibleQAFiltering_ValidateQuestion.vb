' Applies this product library's own rules on top of the inherited script's transform and
' filtering logic, adjusting windows, grille applications and mull questions after or before the
' base class has run. WindowTransformRules is the largest part: it lets the base rules run, reads
' the current back-end answers from the window and its top-most parent window, and rewrites
' ProductType, BaseProductType, series and the ADP reference through a fixed sequence of rule
' blocks in which later assignments overwrite earlier ones. The grille-app hook saves the bar
' thickness before an answer changes, and the stile-and-rail filtering hook fills in missing
' numeric answer values before delegating to the base filtering. The CustomCondition overloads
' route named conditions to the shared-functions routines, and both CustomAction overloads simply
' forward to the base class.
Option Explicit On
Imports WeltaRia

Partial Public Class GrilleRatingScript
    Inherits GeneratedScript_TransformLogic

    ''' <summary>
    ''' Keeps a visible mull or regular question from showing an empty or hidden answer. When the
    ''' current answer is missing or hidden, it picks the first visible answer in collection order,
    ''' and if there are no visible answers it hides the question. A question that is already
    ''' hidden, or of any other type, is left as it is.
    ''' </summary>
    Private Sub MullExtensibleQAFiltering_ValidateQuestion(ByRef oMullQuestion As ExtensibleMullQuestion)
        'the following code was moved here from sharedfunctions when the CC CompleteQuestionSetup solution was moved to NCNS
        Dim oMullAnswer As ExtensibleMullAnswer

        If Not oMullQuestion Is Nothing AndAlso (oMullQuestion.QuestionType = QuestionTypes.MullName Or oMullQuestion.QuestionType = QuestionTypes.RegularName) AndAlso oMullQuestion.Visible = True Then
            ' This passes only when the current answer is Nothing or not visible, so a visible
            ' current answer is never replaced.
            If Not (Not oMullQuestion.CurrentAnswer Is Nothing AndAlso oMullQuestion.CurrentAnswer.Visible = True) Then
                'the current answer is invalid or not visible so fix it to a valid answer or make the question invisible
                If oMullQuestion.VisibleAnswerCount > 0 Then
                    ' The first visible answer wins, so the order of the Answers collection
                    ' decides the fallback choice.
                    For Each oMullAnswer In oMullQuestion.Answers
                        If oMullAnswer.Visible Then
                            oMullQuestion.CurrentAnswer = oMullAnswer
                            Exit For
                        End If
                    Next
                Else
                    ' With nothing valid to show, the question is hidden instead of being left on
                    ' an invisible answer.
                    oMullQuestion.Visible = False
                End If
            End If
        End If

    End Sub


    ''' <summary>
    ''' The base logic runs first, and the thickness is recorded afterwards from the answers as they
    ''' stand before the new question takes effect.
    ''' </summary>
    Public Overrides Sub BeforeGrilleAppQuestionChangeLogic(ByVal NewQuestion As WeltaRia.Question, ByVal OldQuestion As WeltaRia.Question, ByVal grilleapp As WeltaRia.AGrilleApp)
        MyBase.BeforeGrilleAppQuestionChangeLogic(NewQuestion, OldQuestion, grilleapp)
        'COM-515 Set the grilleapp thickness contstant value before changing a grilleapp answer
        If grilleapp.Questions.Count > 0 Then
            Dim grilleAppQuestion As WeltaRia.Question
            'store the current bar thickness for the grilleapp
            grilleAppQuestion = grilleapp.Questions.Item("Bar Size")
            ' A missing or hidden Bar Size question leaves BarThickness untouched.
            If Not grilleAppQuestion Is Nothing AndAlso grilleAppQuestion.Visible Then
                ' The current answer is validated before it is read, so the float value and the
                ' "Custom" text test below both use the validated answer.
                grilleAppQuestion.ValidateCurrentAnswer()
                If Not grilleAppQuestion.CurrentAnswer.ToString = "Custom" Then
                    ' For any answer other than "Custom", the thickness is that answer's float
                    ' value, for example a Bar Size answer whose CurrentFloatValue is 0.75 gives a
                    ' BarThickness of 0.75.
                    grilleapp.BarThickness = grilleAppQuestion.CurrentFloatValue
                Else 'for the custoim bar size we need to grab the value from the custom bar size question.
                    Dim BarSizeQuestion As WeltaRia.Question
                    BarSizeQuestion = grilleapp.Questions.Item("Custom Bar Size")
                    If Not BarSizeQuestion Is Nothing AndAlso BarSizeQuestion.Visible Then
                        ' If the Custom Bar Size question is missing or hidden, BarThickness keeps
                        ' whatever value it had before this call.
                        grilleapp.BarThickness = BarSizeQuestion.CurrentFloatValue
                    End If

                End If

            End If
        End If

    End Sub


    Public Overrides Sub WindowTransformRules(ByVal SourceWindow As WeltaRia.AWindow)


        ' The current product type Base product type and Series properties must be updated properly
        ' in  this method  based on the Circ Cut user answers.  

        Dim paradigmPerformance As TormeVex.ParadigmPerformance = Nothing

        If (Not SourceWindow.ParentCommon Is Nothing) AndAlso (Not SourceWindow.ParentCommon.paradigmPerformanceList Is Nothing) Then
            ' The timing counter exists only when the window has a parent common object with a
            ' performance list, and it is stopped at the end of this method.
            paradigmPerformance = SourceWindow.ParentCommon.paradigmPerformanceList.AddCounter("PK Library 210", "WindowTransformRules")
            paradigmPerformance.Start()
        End If
        ' The base transform runs before any of the overrides below, so every assignment in this
        ' method wins over what the base class set.
        MyBase.WindowTransformRules(SourceWindow)

        Dim MainWin As WeltaRia.Window

        'Need this in case unit is swinging door
        MainWin = CType(SourceWindow, WeltaRia.Window)
        ' This climbs ParentWindow links to the top-most window. Model, Sash Material and the
        ' door-type tests read from that window, while Hinging, Panel Style, Sidelite Operation
        ' and Center Picture are read from the source window itself.
        While Not MainWin.ParentWindow Is Nothing
            MainWin = CType(MainWin.ParentWindow, WeltaRia.Window)
        End While

        ' These three strings are taken once, before any rule below changes the window. The later
        ' branch tests that use ProdCode or Base_ProdCode therefore see the values from entry,
        ' while tests that read SourceWindow.ProductType directly see any change made earlier in
        ' this method.
        Dim ProdCode As String = SourceWindow.ProductType.ToString()
        Dim Base_ProdCode As String = SourceWindow.BaseProductType.ToString()
        Dim CurProd_Config As String = SourceWindow.ProductConfiguration.ToString()
        Dim CC_Model As String
        Dim CC_DoorPicture As String
        Dim CC_StileCenter_OH As String
        Dim CC_GenerationDisplay As Boolean
        Dim CC_SeriesofUnit_OH As String
        Dim CC_TypeofUnit_OH As String
        Dim CC_TopHead As String

        Dim CC_FSCSD As Boolean
        Dim CC_FSCSDT As Boolean
        Dim CC_SlidingDoor As Boolean
        Dim CC_Sidelite_Operation As String
        Dim CC_FoldingDoor As Boolean
        Dim CC_MultiSlide As Boolean
        Dim CC_OtherShape As Boolean
        Dim RunworkFlows As Boolean

        Dim CC_FrameType As String
        Dim CC_PanelStyle As String

        CC_Model = GetQuestionCurrentBackEndValue(MainWin, "Unit", "Model", True, "")
        CC_TopHead = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Hinging", True, "")
        CC_DoorPicture = GetQuestionCurrentBackEndValue(MainWin, "Unit", "Sash Material", True, "")
        CC_PanelStyle = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Panel Style", True, "")
        CC_Sidelite_Operation = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Sidelite Operation", True, "")

        CC_StileCenter_OH = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Center Picture", True, "")

        CC_GenerationDisplay = CC_IsGenerationDisplay(CType(SourceWindow, WeltaRia.Window))
        CC_FSCSD = CC_IsFSCSlidingDoor(MainWin)
        CC_FSCSDT = CC_IsFSCSlidingDoorTransom(MainWin)
        CC_SlidingDoor = CC_IsSlidingDoor(MainWin)
        CC_OtherShape = CC_IsOtherShape(MainWin)
        CC_FoldingDoor = CC_IsFoldingDoorOrWindow(MainWin)
        CC_MultiSlide = CC_IsMultiSlide(MainWin) 'DE6077
        RunworkFlows = False
        ' RunworkFlows is set only if this helper returns True and either the product type name
        ' already contains StileAndRailDoor, or the window's windowset and group exist and the
        ' group is not loading a configuration. The "Not Contains" part adds nothing beyond the
        ' OrElse.
        If CC_RunSlidingDoorToStileAndRailDoorWorkflows(CType(SourceWindow, WeltaRia.Window)) Then
            If ((SourceWindow.ProductType.ToString()).Contains(ProductTypes.StileAndRailDoor.ToString())) OrElse (Not ((SourceWindow.ProductType.ToString()).Contains(ProductTypes.StileAndRailDoor.ToString())) AndAlso _
                       (Not SourceWindow.ParentWindowset Is Nothing) AndAlso (Not SourceWindow.ParentWindowset.ParentWindowGroup Is Nothing) AndAlso (Not SourceWindow.ParentWindowset.ParentWindowGroup.LoadingConfiguration)) Then
                RunworkFlows = True
            End If

        End If

        ' For these door types, the series ID is written to both the window and its parent
        ' windowset, and the series name only to the windowset. The one Model answer tested below
        ' selects "38", and every other model selects "27".
        If CC_FSCSD = True Or CC_FSCSDT = True Then

            If CC_Model = "Complementary Forgent - Glastra" Then

                SourceWindow.SeriesID = "38"
                SourceWindow.ParentWindowset.SeriesID = "38"
                SourceWindow.ParentWindowset.SeriesName = "Teutonic Series"

            Else
                SourceWindow.SeriesID = "27"
                SourceWindow.ParentWindowset.SeriesID = "27"
                SourceWindow.ParentWindowset.SeriesName = "Ultra Series"
            End If

        End If

        ' For a generation display, the "Type of Unit" answer sets ProductType and BaseProductType
        ' to the same value. For example, "Awning" sets both to 5. An answer that matches none of
        ' the listed values leaves both untouched, and an unmatched "Series of Unit" answer leaves
        ' SeriesID unchanged.
        If CC_GenerationDisplay Then

            CC_SeriesofUnit_OH = GetQuestionCurrentBackEndValue(SourceWindow, "Display", "Series of Unit", True, "")
            CC_TypeofUnit_OH = GetQuestionCurrentBackEndValue(SourceWindow, "Display", "Type of Unit", True, "")

            If CC_TypeofUnit_OH = "Casement" Then

                SourceWindow.ProductType = 3
                SourceWindow.BaseProductType = 3

            ElseIf CC_TypeofUnit_OH = "Awning" Then
                SourceWindow.ProductType = 5
                SourceWindow.BaseProductType = 5
            ElseIf CC_TypeofUnit_OH = "Double Hung" Then
                SourceWindow.ProductType = 11
                SourceWindow.BaseProductType = 11

            ElseIf CC_TypeofUnit_OH = "Single Hung" Then
                SourceWindow.ProductType = 9
                SourceWindow.BaseProductType = 9

            ElseIf CC_TypeofUnit_OH = "Double Slider" Then
                SourceWindow.ProductType = 17
                SourceWindow.BaseProductType = 17
            ElseIf CC_TypeofUnit_OH = "Single Slider" Then
                SourceWindow.ProductType = 15
                SourceWindow.BaseProductType = 15
            End If

            If CC_SeriesofUnit_OH = "Wood - Heritage Series" Then
                SourceWindow.SeriesID = "28"

            ElseIf CC_SeriesofUnit_OH = "Aluminum Clad - Classic Series" Then
                SourceWindow.SeriesID = "29"

            ElseIf CC_SeriesofUnit_OH = "Extruded Aluminum Clad - Ultra Series" Then
                SourceWindow.SeriesID = "27"

            ElseIf CC_SeriesofUnit_OH = "Vinyl - Latitude Series" Then
                SourceWindow.SeriesID = "32"

            ElseIf CC_SeriesofUnit_OH = "Vinyl - Windquest Series" Then
                SourceWindow.SeriesID = "37"

            ElseIf CC_SeriesofUnit_OH = "Vinyl - 4500 Series" Or CC_SeriesofUnit_OH = "Vinyl - Teutonic Series" Then
                SourceWindow.SeriesID = "38"

            End If

        End If

        ' The Bay rules apply only when the window has at least one mull on both its left and
        ' right sides. If either side is missing or empty, both product types stay as they are.
        If CurProd_Config = "Bay" Then

            If SourceWindow.LeftMulls IsNot Nothing AndAlso SourceWindow.LeftMulls.Count > 0 AndAlso SourceWindow.RightMulls IsNot Nothing AndAlso SourceWindow.RightMulls.Count > 0 Then

                ' When Center Picture is "Yes", a non-vinyl window with BaseProductType 3 ends up
                ' with ProductType 2 and BaseProductType 4. Without a center picture, a
                ' BaseProductType of 3 or 4 sets both values to 3.
                If CC_StileCenter_OH = "Yes" Then

                    '01/28/08  Accomodate new craftsman stuff
                    If Not CC_IsVinyl(SourceWindow) Then
                        SourceWindow.ProductType = 2
                    Else
                        SourceWindow.ProductType = 1
                    End If


                    ' This test reads BaseProductType as it stands now, which may already have
                    ' been set by the generation display block above.
                    If SourceWindow.BaseProductType = 3 Or SourceWindow.BaseProductType = 4 Then
                        SourceWindow.BaseProductType = 4
                    ElseIf CC_IsDoubleHungBay(SourceWindow) Or Not CC_IsVinyl(SourceWindow) Then
                        '01/28/08  Accomodate new craftsman stuff
                        SourceWindow.BaseProductType = 11
                    Else
                        SourceWindow.BaseProductType = 9
                    End If
                Else
                    If SourceWindow.BaseProductType = 3 Or SourceWindow.BaseProductType = 4 Then
                        SourceWindow.ProductType = 3
                        SourceWindow.BaseProductType = 3
                    Else
                        '8/25/09 DE6155, WO18079 Change below
                        If CC_IsDoubleHungBay(SourceWindow) Then
                            SourceWindow.ProductType = 11
                            SourceWindow.BaseProductType = 11
                        Else
                            SourceWindow.ProductType = 9
                            SourceWindow.BaseProductType = 9
                        End If
                    End If

                End If
            End If

        End If

        ' Only the first matching branch of this chain runs. In this first branch the assignments
        ' are applied in order, so if both the folding and sliding flags are set, ProductType ends
        ' at 64.
        If CC_OtherShape And (CC_FoldingDoor = True Or CC_SlidingDoor = True Or CC_MultiSlide = True) Then

            If CC_FoldingDoor = True Then
                SourceWindow.ProductType = 30
            End If

            If CC_SlidingDoor = True Then
                SourceWindow.ProductType = 64
            End If

            If CC_MultiSlide = True Then
                SourceWindow.ProductType = 64
            End If

        ElseIf RunworkFlows Then
            Dim PanelWide As Single = 0
            ' The panel count comes from the windowset's layout question. When there is no
            ' windowset or no such question, PanelWide stays 0, no case below matches, and
            ' ProductType is unchanged.
            If (Not SourceWindow.ParentWindowset Is Nothing) AndAlso (Not SourceWindow.ParentWindowset.LayoutQuestions.Item("Number of Panels Wide") Is Nothing) Then
                PanelWide = SourceWindow.ParentWindowset.LayoutQuestions.Item("Number of Panels Wide").CurrentFloatValue
            End If

            ' The Modify Stiles and Rails dimension follows Panel Style only while the window is
            ' not yet a stile-and-rail type. It is marked as answered by the template even when
            ' the named answer is not found.
            If Not (SourceWindow.ProductType.ToString()).Contains(ProductTypes.StileAndRailDoor.ToString()) Then
                'DE7021
                Dim dim4 As Dimension
                dim4 = SourceWindow.Dimensions("Modify Stiles and Rails")
                If (Not dim4 Is Nothing) Then
                    'for 1 and 2 panel doors the regular stiles are default and for 3 and 4 panel door the wide stiles are default.
                    If CC_PanelStyle = "Regular Stiles" Then
                        If Not dim4.Answers.Item("Regular Stiles") Is Nothing Then
                            dim4.CurrentAnswer = dim4.Answers.Item("Regular Stiles")
                        End If
                        dim4.AnsweredBy = AnsweredBy.Template
                    ElseIf CC_PanelStyle = "Wide Stiles" Then
                        If Not dim4.Answers.Item("Wide Stiles") Is Nothing Then
                            dim4.CurrentAnswer = dim4.Answers.Item("Wide Stiles")
                        End If
                        dim4.AnsweredBy = AnsweredBy.Template
                    End If
                    'DE7021
                End If

            End If
            ' The comparison is numeric on a Single, so 3 sets ProductType to 52, while a count
            ' such as 2.5 or 5 leaves ProductType as it was.
            Select Case PanelWide
                Case 1
                    SourceWindow.ProductType = 50
                Case 2
                    SourceWindow.ProductType = 51
                Case 3
                    SourceWindow.ProductType = 52
                Case 4
                    SourceWindow.ProductType = 53
            End Select

        ElseIf ProdCode = "DoubleSlidingDoor" Or (CC_FSCSD = True And CC_Model = "Complementary Forgent - Glastra") Then
            Dim tempFSCSD_Panels As Single
            If (Not SourceWindow.ParentWindowset Is Nothing) AndAlso (Not SourceWindow.ParentWindowset.LayoutQuestions.Item("Number of Panels Wide") Is Nothing) Then
                tempFSCSD_Panels = SourceWindow.ParentWindowset.LayoutQuestions.Item("Number of Panels Wide").CurrentFloatValue
            End If
            ' The ADP is cleared before the remap whenever the current product type name contains
            ' StileAndRailDoor, compared without regard to case.
            If (SourceWindow.ProductType.ToString()).ToLower().Contains(ProductTypes.StileAndRailDoor.ToString().ToLower()) Then
                SourceWindow.ADP = Nothing
            End If
            ' As above, a panel count outside 1 to 4, or a missing layout question, leaves
            ' ProductType unchanged.
            Select Case tempFSCSD_Panels
                Case 1
                    SourceWindow.ProductType = 64 'FSCSL 1Panel
                Case 2
                    SourceWindow.ProductType = 24 'FSCSL 2Panel
                Case 3
                    SourceWindow.ProductType = 25 '3Panel
                Case 4
                    SourceWindow.ProductType = 26 '4 Panel

            End Select


        ElseIf Base_ProdCode = "StileAndRailDoor" Or (CC_IsFoldingDoorOrWindow(SourceWindow) And (Not CC_IsVistaLuxeAL(SourceWindow))) Then

            Dim CC_StileRail_panelsWide As Single
            If (Not SourceWindow.ParentWindowset Is Nothing) AndAlso (Not SourceWindow.ParentWindowset.LayoutQuestions.Item("Number of Panels Wide") Is Nothing) Then
                CC_StileRail_panelsWide = SourceWindow.ParentWindowset.LayoutQuestions.Item("Number of Panels Wide").CurrentFloatValue
            End If

            ' The material answer is taken from the top-most window. "Fiberglass", or any value
            ' containing "Steel", uses the 35–39 range, and every other material falls through to
            ' the 50–54 range below.
            If (CC_DoorPicture = "Fiberglass" Or CC_DoorPicture.Contains("Steel")) Then
                Select Case CC_StileRail_panelsWide

                    Case 2
                        SourceWindow.ProductType = 36


                    Case 3
                        SourceWindow.ProductType = 37


                    Case 4
                        SourceWindow.ProductType = 38


                    Case 1
                        If CC_TopHead = "SDLT" Then
                            SourceWindow.ProductType = 39
                        Else
                            SourceWindow.ProductType = 35 'DE6155, WO18079
                        End If

                End Select


            Else  '  V3.3.00

                'NOT Vistaluxe Al

                'Added as part of DE6081 because of prod_type/ Base_ProdType mismatch
                Dim V10_PT As WeltaRia.ProductTypes = SourceWindow.ProductType

                ' V10_PT records the product type before this remap, so that the ADP can be
                ' dropped only when the remap actually changed the type.
                Select Case CC_StileRail_panelsWide

                    Case 2
                        SourceWindow.ProductType = 51


                    Case 3
                        SourceWindow.ProductType = 52


                    Case 4
                        SourceWindow.ProductType = 53


                    Case 1
                        If CC_TopHead = "SDLT" Then
                            SourceWindow.ProductType = 54 'DE6155, WO18079
                        Else
                            SourceWindow.ProductType = 50
                        End If
                    Case Else

                        '----- Start of Changes for DE6061/WO12741 -----
                        If CC_IsFoldingDoorOrWindow(SourceWindow) Then
                            ' A window already at 66 keeps that value while its group is loading a
                            ' configuration. Otherwise a folding door or window with an unmatched
                            ' panel count is forced to 50.
                            If ((SourceWindow.ProductType <> 66) OrElse _
                                ((SourceWindow.ProductType = 66) AndAlso (Not SourceWindow.ParentWindowset Is Nothing) AndAlso (Not SourceWindow.ParentWindowset.ParentWindowGroup Is Nothing) AndAlso (Not SourceWindow.ParentWindowset.ParentWindowGroup.LoadingConfiguration))) Then
                                SourceWindow.ProductType = 50
                            End If
                        End If
                        '----- End of Changes for DE6061/WO12741 -----

                End Select

                'Added as part of DE6081 because of prod_type/ Base_ProdType mismatch
                If (V10_PT <> SourceWindow.ProductType AndAlso SourceWindow.ADP IsNot Nothing) Then
                    ' The ADP is cleared only when the type really changed, for example from 51 to
                    ' 52 after the panel count goes from 2 to 3. When the type is unchanged, the
                    ' existing ADP is kept.
                    SourceWindow.ADP = Nothing
                End If


            End If


        ElseIf ProdCode = "SwingingDoor" Or ProdCode = "SwingingDoorSidelite" Then

            Dim CC_SD_panelsWide As Single
            If (Not SourceWindow.ParentWindowset Is Nothing) AndAlso (Not SourceWindow.ParentWindowset.LayoutQuestions.Item("Number of Panels Wide") Is Nothing) Then
                CC_SD_panelsWide = SourceWindow.ParentWindowset.LayoutQuestions.Item("Number of Panels Wide").CurrentFloatValue
            End If
            ' Swinging doors map 1 to 3 panels, with the SDLT hinging choosing 34 for one panel. A
            ' count of 4 or any other value leaves ProductType unchanged.
            Select Case CC_SD_panelsWide
                Case 2
                    SourceWindow.ProductType = 31
                Case 3
                    SourceWindow.ProductType = 32

                Case 1
                    If CC_TopHead = "SDLT" Then
                        SourceWindow.ProductType = 34
                    Else
                        '8/25/09 DE6155, WO18079 Change below
                        SourceWindow.ProductType = 30
                    End If
            End Select

        ElseIf CC_IsLiftandSlide(SourceWindow) Then
        ElseIf (CC_IsMultiSlide(SourceWindow) And (Not CC_IsVistaLuxeAL(SourceWindow))) Then


            '----- Start of Changes for DE6061/WO12741 -----
            If ((SourceWindow.ProductType <> 66) OrElse _
            ((SourceWindow.ProductType = 66) AndAlso (Not SourceWindow.ParentWindowset Is Nothing) AndAlso (Not SourceWindow.ParentWindowset.ParentWindowGroup Is Nothing) AndAlso (Not SourceWindow.ParentWindowset.ParentWindowGroup.LoadingConfiguration))) Then
                ' This is reached only when no earlier branch matched. Windows that pass the
                ' lift-and-slide test stop at the branch before and never get here, and the same
                ' loading-configuration guard as above protects a type of 66.
                SourceWindow.ProductType = 50
            End If
        End If   '  V3.3.00


        '---------------------------Vista Luxe Design Begin  -----------------------
        If CC_IsVistaLuxe(SourceWindow) Then
            ' The Vista Luxe block runs last, so for swinging door transoms it overrides every
            ' product type chosen above.
            CC_FrameType = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Frame Type", True, "")
            If CC_IsSwingingDoorTransom(SourceWindow) Then
                If (CC_FrameType = "Direct Set") Or (CC_IsOtherShape(SourceWindow)) Then
                    ' A direct-set frame or another shape turns the unit into a sliding door for
                    ' both product types and drops its ADP. Otherwise the product type and the
                    ' base product type are set to two different types.
                    SourceWindow.ProductType = ProductTypes.SlidingDoor
                    SourceWindow.BaseProductType = ProductTypes.SlidingDoor
                    SourceWindow.ADP = Nothing 'DE7091
                Else
                    SourceWindow.ProductType = ProductTypes.StileAndRailDoor
                    SourceWindow.BaseProductType = ProductTypes.JackKnifeDoor
                End If
            End If
        End If

        '---------------------------Vista Luxe Design End  -----------------------        

        If (Not paradigmPerformance Is Nothing) Then
            ' The counter is stopped only on this normal exit path.
            paradigmPerformance.Stop()
        End If
    End Sub

    ''' <summary>
    ''' Both CustomAction overloads add nothing and only run the inherited behaviour.
    ''' </summary>
    Protected Overrides Sub CustomAction(ByVal FunctionName As String, ByVal Params As NonCS_WindowQuestionFiltering.CustomWrappingQuestionFilterActionParam)
        MyBase.CustomAction(FunctionName, Params)
    End Sub


    Protected Overrides Sub CustomAction(ByVal FunctionName As String, ByVal Params As NonCS_WindowQuestionFiltering.CustomWindowQuestionFilterActionParam)
        MyBase.CustomAction(FunctionName, Params)
    End Sub


    Protected Overrides Function CustomCondition(ByVal FunctionName As String, ByVal Params As NonCS_WindowQuestionFiltering.CustomWindowQuestionFilterConditionParam) As Boolean
        ' The condition name and window are passed by name to a CustomCondition routine of
        ' CSSharedFunctions through the library object, and the returned object is cast to
        ' Boolean. The grille-app and wrapping overloads follow the same pattern with their own
        ' routine names and arguments.
        Return CType(LibraryObject.RunPKLibraryClassFunction(200, "CSSharedFunctions", "CustomCondition", FunctionName, Params.Window), Boolean)
    End Function

    Protected Overrides Function CustomCondition(ByVal FunctionName As String, ByVal Params As NonCS_WindowQuestionFiltering.CustomGrilleAppQuestionFilterConditionParam) As Boolean
        Return CType(LibraryObject.RunPKLibraryClassFunction(200, "CSSharedFunctions", "CustomCondition_GrilleApp", FunctionName, Params.GrilleApp), Boolean)
    End Function

    Protected Overrides Function CustomCondition(ByVal FunctionName As String, ByVal Params As NonCS_WindowQuestionFiltering.CustomGrilleFilterConditionParam) As Boolean
        ' Unlike the other overloads, this one calls CSSharedFunctions directly, casting the
        ' parameter's window to WeltaRia.Window.
        Return CSSharedFunctions.CustomCondition(FunctionName, CType(Params.Window, WeltaRia.Window))
    End Function


    Protected Overrides Function CustomCondition(ByVal FunctionName As String, ByVal Params As NonCS_WindowQuestionFiltering.CustomWrappingQuestionFilterConditionParam) As Boolean
        Return CType(LibraryObject.RunPKLibraryClassFunction(200, "CSSharedFunctions", "CustomCondition_Wrapping", FunctionName, Params.Wrapping), Boolean)
    End Function

    Protected Overrides Sub StileRailDoorQuestionFiltering(ByVal SourceWindow As WeltaRia.AWindow)
        Dim paradigmPerformance As TormeVex.ParadigmPerformance = Nothing

        If (Not SourceWindow.ParentCommon Is Nothing) AndAlso (Not SourceWindow.ParentCommon.paradigmPerformanceList Is Nothing) Then
            paradigmPerformance = SourceWindow.ParentCommon.paradigmPerformanceList.AddCounter("PK Library 210", "StileRailDoorQuestionFiltering")
            paradigmPerformance.Start()
        End If
        'COM-516 First loop through the questions and assign values in float value if not set

        Dim QG As QuestionGroup
        Dim Q As Question
        Dim Ans As Answer
        For Each QG In SourceWindow.QuestionGroups
            For Each Q In QG.Questions
                If (Q.QuestionType = QuestionTypes.RegularName) Then
                    For Each Ans In Q.Answers
                        ' A FloatValue of -1 marks an answer with no numeric value. When its
                        ' back-end name is numeric, for example "1.25", the FloatValue becomes
                        ' 1.25, and if that answer is the question's current answer,
                        ' CurrentFloatValue is updated to match.
                        If Ans.FloatValue = -1 AndAlso IsNumeric(Ans.BackendName) Then
                            Ans.FloatValue = CType(Ans.BackendName, Single)
                            If (Not Q.CurrentAnswer Is Nothing AndAlso Q.CurrentAnswer Is Ans) Then
                                Q.CurrentFloatValue = Ans.FloatValue
                            End If
                        End If
                    Next
                End If
            Next
        Next

        ' The base filtering runs only after every regular question's numeric values have been
        ' filled in, so it sees the converted float values.
        MyBase.StileRailDoorQuestionFiltering(SourceWindow)
        If Not paradigmPerformance Is Nothing Then
            paradigmPerformance.Stop()
        End If
    End Sub

End Class
