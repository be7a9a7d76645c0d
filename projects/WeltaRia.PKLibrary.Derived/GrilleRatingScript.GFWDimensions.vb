' Overrides the generated transform-logic hooks for grille rating windows, wrapping each base call
' in optional performance counters and then adjusting window state. The dimension hooks sync rail
' positions from the rail Y-axis dimension and reset the intermediate rail location answer. The
' filtering hooks default helper questions on the root window, copy the overall PG rating into the
' DP ratings, and pass the window to numbered library classes through RunPKLibraryClassFunction
' with a one-element argument array. Grille filtering hides patterns by unit kind, shape and panel
' style, reapplies a visible grille app for field service and tags duplicate hidden patterns,
' while shape answers are mapped to ExtendedShapes through a cache.
Imports WeltaRia
Imports WeltaRia.VSAPKLibrary
Imports TormeVex

Partial Public Class GrilleRatingScript
    Inherits GeneratedScript_TransformLogic

   ''' <summary>
   ''' Returns True when the base asked for it or when the rail branch moved the position; a True
   ''' from the base is never turned back to False here.
   ''' </summary>
   Protected Overrides Function GFWDimensions(ByVal ADP As AAdvacnedDrawingParametric, ByVal window As AWindow) As Boolean
       'If you return true from this function, it will force the UWDimensions function to be called after the acadApp is called
       Dim bUpdateDimensionsAfterApp As Boolean
       ' The counter is created only when both the parent common object and its performance list
       ' exist; otherwise oPerf stays Nothing and the Stop at the end is skipped.
       Dim oPerf As CommonLibrary.ParadigmPerformance = Nothing
       If Not window.ParentCommon Is Nothing AndAlso Not window.ParentCommon.paradigmPerformanceList Is Nothing Then
           oPerf = window.ParentCommon.paradigmPerformanceList.AddCounter("PK Library 210", "GFWDimensions")
           oPerf.Start()
       End If

       ' The base runs first, so the rail check below works on whatever position and dimension
       ' values the base leaves behind.
       bUpdateDimensionsAfterApp = MyBase.GFWDimensions(ADP, window)

       'v20.0 b18 part 2
       'Purpose: Dimension rule needed to handle scenario when the dimension value = -1 plus position variable equals 0.
       '   The "set multiple" with a staic value rule is different here than it is in the code behind
       '   in the Dimensions tab.  In the static rule, it stops evaluating as soon as it finds a true rule.
       '   We cannot add another rule to the parameter as it would always return true.
       '   We have an extra part to this rule in the code behind to correce the position based
       '   on the value of the dimension.
       'Created: 12/4/2012
       '------------------------------------------------------------------------------------------------------------------
       Select Case window.SubUnitType
           ' Only top, interior mid and bottom rails are checked; every other sub-unit type passes
           ' through with the base result.
           Case SubUnitTypes.Top_Rail, SubUnitTypes.Mid_Rail_Interior, SubUnitTypes.Bottom_Rail
               ' The ADP is converted to the stile-and-rail type here, so these sub-unit types
               ' must carry that parametric for the Position reads below to work.
               Dim oTnRp As AStileAndRailPanelParametric = ADP
               ' oDim is typed Object, so Value is read by late binding; the dimension is found by
               ' its rail Y-axis measurement type rather than by name.
               Dim oDim As Object = window.Dimensions.FindByType(MeasurementTypes.Rail_Y_Axis)
               ' Example: dimension 24 with position 20 copies 24 into Position; dimension -1 with
               ' position 0 is left alone; dimension -1 with position 5 sets Position to -1.
               If oTnRp.Position <> oDim.Value AndAlso Not (oDim.Value = -1 AndAlso oTnRp.Position = 0) Then
                   oTnRp.Position = oDim.Value
                   bUpdateDimensionsAfterApp = True
               End If

       End Select
       'END v20.0 b18 part 2
       '-------------------------------------------------------------------------



       If Not oPerf Is Nothing Then
           ' Stopped only on a normal return, so the timing covers both the base call and the rail
           ' check.
           oPerf.Stop()
       End If

       Return bUpdateDimensionsAfterApp


   End Function

   ''' <summary>
   ''' Adds only timing around the base GFWOther; the base result is returned unchanged.
   ''' </summary>
   Protected Overrides Function GFWOther(ByVal ADP As AAdvacnedDrawingParametric, ByVal window As AWindow) As Boolean

       Dim resultBoolean As Boolean
       Dim oPerf As CommonLibrary.ParadigmPerformance = Nothing
       If Not window.ParentCommon Is Nothing AndAlso Not window.ParentCommon.paradigmPerformanceList Is Nothing Then
           oPerf = window.ParentCommon.paradigmPerformanceList.AddCounter("PK Library 210", "GFWOther")
           oPerf.Start()
       End If
       resultBoolean = MyBase.GFWOther(ADP, window)
       If Not oPerf Is Nothing Then
           oPerf.Stop()
       End If

       Return resultBoolean

   End Function

   ''' <summary>
   ''' Runs the base dimension update and then, for intermediate rail sub-units, points the location
   ''' entry at its location answer; a missing dimension or answer leaves the current answer as it
   ''' is.
   ''' </summary>
   Protected Overrides Sub UWDimensions(ByVal ADP As AAdvacnedDrawingParametric, ByVal window As AWindow)

       Dim oPerf As CommonLibrary.ParadigmPerformance = Nothing
       If Not window.ParentCommon Is Nothing AndAlso Not window.ParentCommon.paradigmPerformanceList Is Nothing Then
           oPerf = window.ParentCommon.paradigmPerformanceList.AddCounter("PK Library 210", "UWDimensions")
           oPerf.Start()
       End If
       ' Base first, so the answer chosen below replaces whatever the base selected for the
       ' location entry.
       MyBase.UWDimensions(ADP, window)

       'Added for V7.0 - Intermediate Rail Location should start to match Milenix.
       '------------------------------------------------------------------------------------------------------------------
       If window.SubUnitName.Contains("Intermediate Rail ") Then
           ' This applies only to sub-units whose name contains "Intermediate Rail " with the
           ' trailing space. It runs on every call after the base method, so the location entry
           ' is reset to "Milenix Location" each time that answer exists.
           Dim oDim As Dimension = window.Dimensions.Item("Intermediate Rail Location Entry")
           If Not oDim Is Nothing Then
               Dim oAnswer As Answer = oDim.Answers.Item("Milenix Location")
               If Not oAnswer Is Nothing Then
                   oDim.CurrentAnswer = oAnswer
               End If
           End If
       End If
       'END Added for V7.0 - Intermediate Rail Location should start to match Milenix.
       '-------------------------------------------------------------------------

       If Not oPerf Is Nothing Then
           oPerf.Stop()
       End If
   End Sub


   ''' <summary>
   ''' Get the ADP Shape that better matches the answer passed in.
   ''' </summary>
   ''' <param name="SourceAnswer">Answer from the Unit Shape Question</param>
   ''' <returns>The ADP Shape</returns>
   Protected Overrides Function GetADPShapeFromAnswer(ByVal SourceAnswer As Answer) As ExtendedShapes

       ' Static in an instance method gives one cache per script instance that survives across
       ' calls; it maps the raw backend name to its resolved shape, including failures stored as
       ' 0.
       Static s_shapesLookup As Dictionary(Of String, ExtendedShapes)
       ' Created lazily on the first call because a Static declared without an initializer starts
       ' as Nothing.
       If s_shapesLookup Is Nothing Then
           s_shapesLookup = New Dictionary(Of String, ExtendedShapes)
       End If
       Dim backendName As String = SourceAnswer.BackendName
       Dim adpShape As ExtendedShapes
       ' A name already cached skips all string rewriting and the enum scan below.
       If Not s_shapesLookup.TryGetValue(backendName, adpShape) Then
           ' 0 is the fallback when no enum member name matches; it is cached too, so an unknown
           ' name is resolved only once.
           adpShape = 0
           Dim strADPShape As String = backendName

           ' The rewrites run in order: exact Standard Rectangle first, then Rectangle plus a
           ' space to Rect, Inverse to Inv, then every space removed. Example: Rectangle Inverse
           ' Left becomes RectInverse Left, then RectInv Left, then RectInvLeft, which is compared
           ' with enum member names.
           If strADPShape.Equals("Standard Rectangle") Then
               strADPShape = "StandardHorizontalRect"
           End If
           If strADPShape.Contains("Rectangle ") Then
               strADPShape = strADPShape.Replace("Rectangle ", "Rect")
           End If
           If strADPShape.Contains("Inverse") Then
               strADPShape = strADPShape.Replace("Inverse", "Inv")
           End If
           If strADPShape.Contains(" ") Then
               ' Replace here is the Visual Basic string function and removes every space, not
               ' just the first.
               strADPShape = Replace(strADPShape, " ", "")
           End If

           'Check all the extension shapes first
           Dim tempADPShape As ExtendedShapes
           ' Radius is mapped explicitly to the left-and-right radius shape; every other name must
           ' equal an ExtendedShapes member name exactly, case included.
           Select Case strADPShape
               Case "Radius"
                   adpShape = ExtendedShapes.RadiusLeftAndRight
               Case Else
                   ' GetValues yields the members in value order and the first whose ToString
                   ' equals the rewritten name wins; ToString gives the member name for a defined
                   ' value.
                   For Each tempADPShape In System.Enum.GetValues(GetType(ExtendedShapes))
                       If (strADPShape = tempADPShape.ToString) Then
                           adpShape = tempADPShape
                           Exit For
                       End If
                   Next
           End Select
           s_shapesLookup(backendName) = adpShape
       End If
       Return adpShape

   End Function

   ''' <summary>
   ''' Add code here that you want executed EVERY time a question is changed on the window
   ''' </summary>
   ''' <param name="SourceWindow">Window that is being processed</param>
   Public Overrides Sub WindowQuestionFiltering(ByVal SourceWindow As AWindow)

       ' Section timing happens only when processingBenchmarks is True; each timed block below
       ' tests the same condition.
       Dim processingBenchmarks As Boolean = False
       Dim openDoorW As Window
       Dim oPerf As CommonLibrary.ParadigmPerformance = Nothing
       Dim oPerfSect As CommonLibrary.ParadigmPerformance = Nothing
       If Not SourceWindow.ParentCommon Is Nothing AndAlso Not SourceWindow.ParentCommon.paradigmPerformanceList Is Nothing And processingBenchmarks Then
           oPerf = SourceWindow.ParentCommon.paradigmPerformanceList.AddCounter("PK Library 210", "WindowQuestionFiltering")
           oPerf.Start()
           oPerfSect = SourceWindow.ParentCommon.paradigmPerformanceList.AddCounter("PK Library 210", "WindowQuestionFiltering  - Sect. 1")
           oPerfSect.Start()
       End If

       ' Climbs ParentWindow links to the topmost window; the unit helpers below are filled only
       ' when the source is that root, so sub-units skip them.
       openDoorW = SourceWindow
       While Not openDoorW.ParentWindow Is Nothing
           openDoorW = openDoorW.ParentWindow
       End While

       If SourceWindow Is openDoorW AndAlso (Not SourceWindow.ParentCommon Is Nothing) Then

           ' Each helper question is optional: a missing Unit group or question just skips its
           ' step.
           Dim oQG As QuestionGroup = SourceWindow.QuestionGroups.Item("Unit")
           If oQG IsNot Nothing Then
               Dim questionWindowCalc As Question = oQG.Questions.Item("Dynamic Defaulting Helper")
               Dim questionWindowCalcQuote As Question = oQG.Questions.Item("Dynamic Defaulting Helper 2")
               Dim questionTranslateHelper As Question = oQG.Questions.Item("Translate Helper")
               Dim questionCatalog As Question = oQG.Questions.Item("Catalog")
               Dim questionCatalogHelper As Question = oQG.Questions.Item("Catalog Helper")

               If Not questionWindowCalcQuote Is Nothing Then
                   ' Filled only while empty, so a stored value survives later passes.
                   If questionWindowCalcQuote.CurrentStringValue = "" Then
                       questionWindowCalcQuote.CurrentStringValue = CommonConstants.PK_LookupAttribute(SourceWindow, "447", "Current", "-", "-")
                   End If
               End If

               If Not questionWindowCalc Is Nothing Then
                   ' Also filled only when empty. The text is the active setting, or Unknown when
                   ' it is Nothing, then two colons and DataAccess.PKVersion; with no setting and
                   ' a PKVersion of 12 it reads Unknown::12.
                   If questionWindowCalc.CurrentStringValue = "" Then
                       Dim sMilenixSetting = CommonConstants.GetMilenixPKSetting(CommonConstants.MilenixPKSetting.ActivePKVersionSetting)
                       If sMilenixSetting Is Nothing Then
                           sMilenixSetting = "Unknown"
                       End If
                       Dim strVersionInfo As String = sMilenixSetting & "::"
                       strVersionInfo = strVersionInfo & DataAccess.PKVersion
                       questionWindowCalc.CurrentStringValue = strVersionInfo

                   End If
               End If

               If Not questionTranslateHelper Is Nothing Then
                   ' Stays True unless a window group is reachable and reports it is not loading a
                   ' configuration, so a missing windowset or group counts as loading.
                   Dim bLoadedFromConfig As Boolean = True
                   If Not SourceWindow.ParentWindowset Is Nothing AndAlso Not SourceWindow.ParentWindowset.ParentWindowGroup Is Nothing AndAlso
                                      Not SourceWindow.ParentWindowset.ParentWindowGroup.LoadingConfiguration Then
                       bLoadedFromConfig = False
                   End If
                   ' Refreshed when empty or outside a configuration load; during a load a stored
                   ' value is kept.
                   If questionTranslateHelper.CurrentStringValue = "" Or bLoadedFromConfig = False Then
                       questionTranslateHelper.CurrentStringValue = CommonConstants.PK_LookupAttribute(SourceWindow, "445", "Current", "-", "-")
                   End If
               End If


               'If we are not in Remote Mode we need to default the questionCatalogHelper
               If Not questionCatalogHelper Is Nothing Then
                   ' Skipped only when RemoteMode is True and PKVersion is something other than
                   ' -1; with PKVersion -1 the helper is updated even in remote mode.
                   If Not (Me.RemoteMode = True And Not DataAccess.PKVersion = "-1") Then
                       Dim bLoadedFromConfig As Boolean = True
                       If Not SourceWindow.ParentWindowset Is Nothing AndAlso Not SourceWindow.ParentWindowset.ParentWindowGroup Is Nothing AndAlso
                                          Not SourceWindow.ParentWindowset.ParentWindowGroup.LoadingConfiguration Then
                           bLoadedFromConfig = False
                       End If
                       ' Same load rule as the translate helper: refreshed when empty or when no
                       ' configuration is loading.
                       If questionCatalogHelper.CurrentStringValue = "" Or bLoadedFromConfig = False Then
                           ' The library call runs before the Catalog answer is read, so the id
                           ' below is whatever the catalog question holds after that call.
                           LibraryObject.RunPKLibraryClassFunction(1003, "WindowQuestionFiltering_Unit", "SetCatalog", New Object() {SourceWindow, questionCatalog})
                           Dim intCatalogID As Integer = 0
                           If Not questionCatalog Is Nothing AndAlso Not questionCatalog.CurrentAnswer Is Nothing Then
                               ' A missing answer or non-numeric backend name leaves the id at 0,
                               ' which skips the update below.
                               Integer.TryParse(questionCatalog.CurrentAnswer.BackendName, intCatalogID)
                           End If

                           If intCatalogID > 0 Then
                               Dim intCurrentCatalogHelperValue As Integer = 0
                               ' Prices are updated only when the helper already holds a number,
                               ' the previously stored catalog id. Example: helper 7 and catalog 9
                               ' pass 7 and 9 to the price update and the helper becomes 9; an
                               ' empty helper fails the parse, so no price update runs but 9 is
                               ' still stored.
                               If Integer.TryParse(questionCatalogHelper.CurrentStringValue, intCurrentCatalogHelperValue) Then
                                   UpdateAddonListPricesForPriceBookChange(SourceWindow, intCurrentCatalogHelperValue, intCatalogID)
                               End If
                               ' The integer is stored through implicit conversion to text, so the
                               ' next pass parses it back as the old catalog id.
                               questionCatalogHelper.CurrentStringValue = intCatalogID
                           End If
                       End If
                   End If

               End If

           End If

       End If

       Dim DefaultMsg As String = ""
       ' This Performance check runs for every window, root or sub-unit.
       Dim oPerformance As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Performance", "Specify Desired PG Rating", False, DefaultMsg)
       ' Only the overall entry mode copies the overall value into both DP ratings.
       If oPerformance = "Yes, Enter by Overall" Then
           ' -1 is copied into both DP questions when the overall question is missing. Example: an
           ' overall value of 50 sets positive and negative DP to 50.
           Dim dOvrlPG As Single = -1.0
           Dim oQGPerformance As QuestionGroup = SourceWindow.QuestionGroups.Item("Performance")
           Dim oQuestion As Question = Nothing

           If Not oQGPerformance Is Nothing Then
               oQuestion = oQGPerformance.Questions.Item("Desired Overall PG Rating")
               If Not oQuestion Is Nothing Then
                   dOvrlPG = oQuestion.CurrentFloatValue
               End If

               oQuestion = oQGPerformance.Questions.Item("Desired Positive DP Rating")
               If Not oQuestion Is Nothing Then
                   oQuestion.CurrentFloatValue = dOvrlPG
               End If

               oQuestion = oQGPerformance.Questions.Item("Desired Negative DP Rating")
               If Not oQuestion Is Nothing Then
                   oQuestion.CurrentFloatValue = dOvrlPG
               End If
           End If
       End If

       ' Sub-unit order is fixed before the base filter runs, so the base and library filters see
       ' the corrected order.
       ValidateDHGlassSubUnitOrder(SourceWindow)

       ' Base filtering runs after the local defaults above and before every library filter below.
       MyBase.WindowQuestionFiltering(SourceWindow)
       If Not SourceWindow.ParentCommon Is Nothing AndAlso Not SourceWindow.ParentCommon.paradigmPerformanceList Is Nothing And processingBenchmarks Then
           oPerfSect.Stop()
           oPerfSect = SourceWindow.ParentCommon.paradigmPerformanceList.AddCounter("PK Library 210", "WindowQuestionFiltering  - Sect. 2")
           oPerfSect.Start()
       End If
       Dim oQuestionRatingType As Question = Nothing
       Dim oQGPerf As QuestionGroup = SourceWindow.QuestionGroups.Item("Performance")
       If Not oQGPerf Is Nothing Then
           oQuestionRatingType = oQGPerf.Questions.Item("Rating Type")
       End If
       If Not oQuestionRatingType Is Nothing Then
           ' Forced to Yes on every pass, overwriting any answer the base chose.
           oQuestionRatingType.CurrentStringValue = "Yes"
       End If

       Dim args(0) As Object
       args(0) = SourceWindow
       ' DetermineDPGroup is called before FilterRatingRequired and before the Yes answer
       ' visibility is checked; the same one-element args array is reused for every later library
       ' call.
       Me.LibraryObject.RunPKLibraryClassFunction(1001, "WindowQuestionFiltering_Performance", "DetermineDPGroup", args)

       If Not oQGPerf Is Nothing Then
           Dim question As Question = oQGPerf.Questions.Item("DP Rating Required - Hidden")
           Dim questionPerf As Question = oQGPerf.Questions.Item("Specify Desired PG Rating")
           ' Both questions must exist; otherwise rating-required filtering and entry answer
           ' visibility are left untouched.
           If Not question Is Nothing AndAlso Not questionPerf Is Nothing Then
               FilterRatingRequired(SourceWindow, question)

               'v10.1 b34
               'Purpose:  In VistaLuxe Collection, we only want to allow the user to enter by overall
               'Created:  2/6/2014
               '------------------------------------------------------------------------------------------------------------------
               If SourceWindow.SeriesName = "VistaLuxe Collection AL" Then
                   ' For this one series only the overall entry answer stays visible, whatever the
                   ' hidden question says.
                   questionPerf.Answers.HideAllAnswers()
                   If Not questionPerf.Answers.Item("Yes, Enter by Overall") Is Nothing Then
                       questionPerf.Answers.Item("Yes, Enter by Overall").Visible = True
                   End If
               Else
                   ' The visibility of the hidden question's Yes answer decides the mode: visible
                   ' shows every entry answer, otherwise only No is left visible.
                   If Not question.Answers.Item("Yes") Is Nothing AndAlso question.Answers.Item("Yes").Visible Then
                       questionPerf.Answers.ShowAllAnswers()
                   Else
                       questionPerf.Answers.HideAllAnswers()
                       If Not questionPerf.Answers.Item("No") Is Nothing Then
                           questionPerf.Answers.Item("No").Visible = True
                       End If
                   End If
               End If
           End If
       End If

       ' The remaining library filters run in a fixed order: performance, unit, glass, hardware
       ' and accessories, species finish and colour, then service, each given the same args.
       Me.LibraryObject.RunPKLibraryClassFunction(1001, "WindowQuestionFiltering_Performance", "QuestionFilters_Performance", args)

       If Not SourceWindow.ParentCommon Is Nothing AndAlso Not SourceWindow.ParentCommon.paradigmPerformanceList Is Nothing And processingBenchmarks Then
           oPerfSect.Stop()
           oPerfSect = SourceWindow.ParentCommon.paradigmPerformanceList.AddCounter("PK Library 210", "WindowQuestionFiltering  - Sect. 3 - PK 1001")
           oPerfSect.Start()
       End If
       Me.LibraryObject.RunPKLibraryClassFunction(1003, "WindowQuestionFiltering_Unit", "QuestionFilters_Unit", args)

       If Not SourceWindow.ParentCommon Is Nothing AndAlso Not SourceWindow.ParentCommon.paradigmPerformanceList Is Nothing And processingBenchmarks Then
           oPerfSect.Stop()
           oPerfSect = SourceWindow.ParentCommon.paradigmPerformanceList.AddCounter("PK Library 210", "WindowQuestionFiltering  - Sect. 3B - PK 1003")
           oPerfSect.Start()
       End If

       If Not SourceWindow.ParentCommon Is Nothing AndAlso Not SourceWindow.ParentCommon.paradigmPerformanceList Is Nothing And processingBenchmarks Then
           oPerfSect.Stop()
           oPerfSect = SourceWindow.ParentCommon.paradigmPerformanceList.AddCounter("PK Library 210", "WindowQuestionFiltering  - Sect. 4 - PK 1009")
           oPerfSect.Start()
       End If
       Me.LibraryObject.RunPKLibraryClassFunction(1004, "WindowQuestionFiltering_Glass", "WindowQuestionFiltering_Glass", args)

       If Not SourceWindow.ParentCommon Is Nothing AndAlso Not SourceWindow.ParentCommon.paradigmPerformanceList Is Nothing And processingBenchmarks Then
           oPerfSect.Stop()
           oPerfSect = SourceWindow.ParentCommon.paradigmPerformanceList.AddCounter("PK Library 210", "WindowQuestionFiltering  - Sect. 5 - PK 1004")
           oPerfSect.Start()
       End If
       Me.LibraryObject.RunPKLibraryClassFunction(1005, "WindowQuestionFiltering_Hardware_Accessories", "WindowQuestionFiltering_Hardware_Accessories", args)

       If Not SourceWindow.ParentCommon Is Nothing AndAlso Not SourceWindow.ParentCommon.paradigmPerformanceList Is Nothing And processingBenchmarks Then
           oPerfSect.Stop()
           oPerfSect = SourceWindow.ParentCommon.paradigmPerformanceList.AddCounter("PK Library 210", "WindowQuestionFiltering  - Sect. 6 - PK 1005")
           oPerfSect.Start()
       End If
       Me.LibraryObject.RunPKLibraryClassFunction(1006, "WindowQuestionFiltering_Species_Finish_Color", "WindowQuestionFiltering_Species_Finish_Color", args)

       If Not SourceWindow.ParentCommon Is Nothing AndAlso Not SourceWindow.ParentCommon.paradigmPerformanceList Is Nothing And processingBenchmarks Then
           oPerfSect.Stop()
           oPerfSect = SourceWindow.ParentCommon.paradigmPerformanceList.AddCounter("PK Library 210", "WindowQuestionFiltering  - Sect. 7 - PK 1006")
           oPerfSect.Start()
       End If
       Me.LibraryObject.RunPKLibraryClassFunction(1011, "WindowQuestionFiltering_Service", "QuestionFilters_Service", args)

       If Not SourceWindow.ParentCommon Is Nothing AndAlso Not SourceWindow.ParentCommon.paradigmPerformanceList Is Nothing And processingBenchmarks Then
           oPerfSect.Stop()
           oPerfSect = SourceWindow.ParentCommon.paradigmPerformanceList.AddCounter("PK Library 210", "WindowQuestionFiltering  - Sect. 8 - PK 1011")
           oPerfSect.Start()
       End If

       'V9.0 b17
       '------------------------------------------------------------------------------------------------------------------
       If SourceWindow.SubUnitType = SubUnitTypes.Fixed OrElse SourceWindow.SubUnitType = SubUnitTypes.Operable Then
           ' Runs after all library filters so it works on their final results; only fixed and
           ' operable sub-units get it.
           FilterRatingQuestionsAfterFilteringRules(SourceWindow)
       End If
       'End v9.0 b17
       '------------------------------------------------------------------------------------------------------------------


       If Not oPerf Is Nothing Then
           ' Both counters stop here, before the hiding block below, so that block is not timed.
           oPerf.Stop()
       End If
       If Not oPerfSect Is Nothing Then
           oPerfSect.Stop()
       End If

       ' Hides dimensions when any listed item kind matches, or for stand-alone component parts
       ' unless they are the glass, screen or panel insert kind. The Or operators evaluate every
       ' check rather than stopping at the first True.
       If (CSSharedFunctions.CC_IsOtherMilenixItem(SourceWindow) Or CSSharedFunctions.CC_IsOtherMilenixPart(SourceWindow) Or CSSharedFunctions.CC_IsLinealBulkParts(SourceWindow) Or CSSharedFunctions.CC_IsCustomUnit(SourceWindow) Or CSSharedFunctions.CC_IsSpecialOrderItem(SourceWindow) Or CSSharedFunctions.CC_IsComponentPartsOtherComponent(SourceWindow) Or CSSharedFunctions.CC_IsTestItem(SourceWindow)) _
          Or (CSSharedFunctions.CC_IsStandAloneComponentParts(SourceWindow) AndAlso Not (CSSharedFunctions.CC_IsStandAloneComponentPartsGlass(SourceWindow) Or CSSharedFunctions.CC_IsStandAloneComponentPartsScreen(SourceWindow) Or CSSharedFunctions.CC_IsStandAloneComponentPartsPanelInsert(SourceWindow))) Then
           If Not SourceWindow.Dimensions Is Nothing Then
               ' Every dimension on the window and then on its windowset is hidden; null entries
               ' are skipped.
               For i = 0 To SourceWindow.Dimensions.Count - 1
                   If Not SourceWindow.Dimensions(i) Is Nothing Then
                       SourceWindow.Dimensions(i).Visible = False
                   End If
               Next
           End If
           If Not SourceWindow.ParentWindowset Is Nothing AndAlso Not SourceWindow.ParentWindowset.Dimensions Is Nothing Then
               For i = 0 To SourceWindow.ParentWindowset.Dimensions.Count - 1
                   If Not SourceWindow.ParentWindowset.Dimensions(i) Is Nothing Then
                       SourceWindow.ParentWindowset.Dimensions(i).Visible = False
                   End If
               Next
           End If
           ' Grille questions are hidden for these items as well, and the windowset is marked not
           ' stackable.
           SourceWindow.GrilleQuestionGroup.HideAllQuestions()
           If Not SourceWindow.ParentWindowset Is Nothing Then
               SourceWindow.ParentWindowset.Stackable = False
           End If
       End If
   End Sub

   ''' <summary>
   ''' Window Question Validation function.  This function is used to perform Window Question
   ''' Validations that AREN'T done as part of the Validation tab.
   ''' </summary>
   ''' <param name="SourceWindow">Window that needs to be validated</param>
   ''' <returns>True if something on the window was changed and requires a recalc, else false</returns>
   ''' <remarks>This gets called after WindowQuestinFiltering.</remarks>
   Public Overrides Function WindowQuestionValidation(ByVal SourceWindow As AWindow) As Boolean
       ' Base validation runs first; both results are kept and combined so either reporting a
       ' change asks for a recalc.
       Dim bResult As Boolean = MyBase.WindowQuestionValidation(SourceWindow)
       Dim bResult2, bIsUnlockedDimensions As Boolean
       Dim args(0) As Object
       args(0) = SourceWindow

       'V24.0 B30 - Unlock Dimensions
       bIsUnlockedDimensions = CSSharedFunctions.CC_IsUnlockDimensions(SourceWindow)

       ' Unlocked dimensions switch to the copy variant of the panel style filter; either
       ' variant's return value is converted with CBool.
       If bIsUnlockedDimensions Then
           bResult2 = CBool(Me.LibraryObject.RunPKLibraryClassFunction(1009, "WindowQuestionFiltering_PanelStyle", "QuestionFilters_PanelStyle_Copy", args))
       Else
           'End V24.0 B30 - Unlock Dimensions


           bResult2 = CBool(Me.LibraryObject.RunPKLibraryClassFunction(1009, "WindowQuestionFiltering_PanelStyle", "QuestionFilters_PanelStyle", args))

       End If

       Return bResult Or bResult2

   End Function

   ''' <summary>
   ''' Acts on glass and daylight panel products with exactly two sub-units; any other count is left
   ''' alone.
   ''' </summary>
   Private Sub ValidateDHGlassSubUnitOrder(ByVal oWindow As Window)

       If oWindow.ProductType = ProductTypes.Glass Or oWindow.ProductType = ProductTypes.Daylight_Panels_R71 Then
           If Not oWindow.SubUnits Is Nothing AndAlso oWindow.SubUnits.Count = 2 Then

               Dim bIsWrongOrder As Boolean = True
               ' The order counts as right only when the first name contains Upper,
               ' case-sensitive. Example: Lower then Upper is swapped to Upper then Lower. If
               ' neither name contains Upper the pair is swapped again on each call.
               If oWindow.SubUnits(0).SubUnitName.Contains("Upper") Then
                   bIsWrongOrder = False
               End If

               If bIsWrongOrder Then
                   'sort list
                   Dim newList As New SubUnitList
                   ' A new list is built so both references are held before Clear empties the
                   ' original.
                   newList.Add(oWindow.SubUnits(1))
                   newList.Add(oWindow.SubUnits(0))
                   oWindow.SubUnits.Clear()
                   oWindow.SubUnits.AddRange(newList)
               End If
           End If
       End If
   End Sub

   ''' <summary>
   ''' This method is used to perform Pattern filtering for a given grille defaulting object, and for the
   ''' entire list of Patterns available for the object.  This called before any rules as displayed
   ''' in the Window Defaults Tree (Grille Patterns category) is applied, and before a list of
   ''' Patterns is available for the Grille Pattern question (and Patterns are selected/deselected
   ''' based on rule results).
   ''' </summary>
   ''' <param name="SourceWindow">Source window to apply to.</param>
   ''' <remarks>This method is used to perform filtering on base pattern visibility that needed
   ''' to happen before the Window Defaults rules were evaluated, perhaps due to rule default
   ''' criteria based on GPI or existing pattern visibility.</remarks>
   Public Overrides Sub GrilleAppAndPatternFiltering(ByVal SourceWindow As AWindow)
       ' Shape filtering runs before the base so base rules work on the reduced set; the grids
       ' library class then runs on the result.
       FilterPatternsPerShape(SourceWindow.GrilleEngine)
       MyBase.GrilleAppAndPatternFiltering(SourceWindow)

       Dim args(0) As Object
       args(0) = SourceWindow
       Me.LibraryObject.RunPKLibraryClassFunction(1008, "GrilleAppQuestionFiltering_Grids", "GrilleAppAndPatternFiltering_Grids", args)

       Dim bIsCustomUnit As Boolean
       Dim bIsOtherShape As Boolean
       Dim bIsOtherMilenixItem As Boolean
       Dim bIsDoorPanel As Boolean
       Dim strPanelMat As String
       Dim fWidth As Single = 0.0
       Dim fHeight As Single = 0.0
       Dim strDefaultMsg As String = ""

       ' Sash Material decides the fiberglass door panel branch; all flags are read once before
       ' the pattern loop.
       strPanelMat = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Sash Material", True, strDefaultMsg)

       bIsCustomUnit = CSSharedFunctions.CC_IsCustomUnit(SourceWindow)
       bIsOtherShape = CSSharedFunctions.CC_IsOtherShape(SourceWindow)

       bIsOtherMilenixItem = CSSharedFunctions.CC_IsOtherMilenixItem(SourceWindow)
       bIsDoorPanel = CSSharedFunctions.CC_IsNewKDoorPanels(SourceWindow)

       ' This loop only hides patterns and never shows them, so anything hidden by the base or the
       ' library stays hidden.
       For Each ap As AGrillePattern In SourceWindow.AllGrillePatterns
           ' These two GPI values are hidden for all but custom units and other shapes, with the
           ' shoji wall exceptions below.
           If (ap.GPI = 12 Or ap.GPI = 1312) AndAlso (Not bIsCustomUnit And Not bIsOtherShape) Then

               Select Case SourceWindow.WindowType
                   Case WindowTypes.SHOJIWALL
                       'No adjustment for this window type
                   Case WindowTypes.SHOJIWALL_Hinged
                       ' Reset per pattern so a missing dimension reads as 0.
                       fWidth = 0.0
                       fHeight = 0.0
                       If Not SourceWindow.Dimensions("Frame Short Side") Is Nothing Then
                           fWidth = SourceWindow.Dimensions("Frame Short Side").Value
                       End If
                       If Not SourceWindow.Dimensions("Frame Y-Axis") Is Nothing Then
                           fHeight = SourceWindow.Dimensions("Frame Y-Axis").Value
                       End If

                       ' Hidden only when the short side is positive and the two values nearly
                       ' cancel. Example: short side 30 and Y-axis -29.5 give 0.5, under 1, so
                       ' hidden; 30 and 40 give 70 and the pattern stays.
                       If fWidth > 0 Then
                           If Math.Abs(fWidth + fHeight) < 1 Then
                               ap.Visible = False
                           End If
                       End If
                   Case Else
                       ap.Visible = False
               End Select
           End If

           'Start addition for v5.7.  Accomplished by refactoring pattern filter code below.
           If strPanelMat = "Fiberglass" Then
               If bIsDoorPanel Then
                   If Not SourceWindow.QuestionGroups.Item("Unit").Questions.Item("Panel Style") Is Nothing AndAlso
                       Not SourceWindow.QuestionGroups.Item("Unit").Questions.Item("Panel Style").CurrentAnswer Is Nothing Then

                       ' The check is case-sensitive and colonial wins when the text has both
                       ' words; a text with neither leaves every pattern as it was.
                       If SourceWindow.QuestionGroups.Item("Unit").Questions.Item("Panel Style").CurrentAnswer.HelpDescription.Contains("COLONIAL") Then
                           If Not ap.GPI = 1 And Not ap.GPI = 1301 Then
                               ap.Visible = False
                           End If
                       ElseIf SourceWindow.QuestionGroups.Item("Unit").Questions.Item("Panel Style").CurrentAnswer.HelpDescription.Contains("MARGINAL") Then
                           If Not ap.GPI = 2 And Not ap.GPI = 1302 Then
                               ap.Visible = False
                           End If
                       End If

                   End If
               End If

           End If
           'End addition for v5.7

       Next

       'v20.0 b27 part 1
       '------------------------------------------------------------------------------------------------------------------
       Dim bIsFieldService As Boolean = CSSharedFunctions.CC_IsFieldService(SourceWindow)
       ' Applies only to field service windows that have a current grille app.
       If bIsFieldService AndAlso SourceWindow.Grilleapp IsNot Nothing Then
           For Each ga As AGrilleApp In SourceWindow.AllGrilleApps
               ' When the current app's entry is hidden, the first visible app found is applied
               ' instead; if none is visible nothing is applied. The outer Exit For stops after
               ' the first entry with the current GAI.
               If ga.GAI = SourceWindow.Grilleapp.GAI AndAlso ga.Visible = False Then

                   For Each mga As AGrilleApp In SourceWindow.AllGrilleApps
                       If mga.Visible = True Then
                           SourceWindow.GrilleEngine.ApplyGrilleAppToWindow(SourceWindow, mga)
                           Exit For
                       End If
                   Next

                   Exit For
               End If
           Next
       End If
       'END v20.0 b27 part 1
       '-----------------------------------------------------------------------


       'v16.2 Part W
       'Purpose: Version 152
       'Created: 10/25/16
       '------------------------------------------------------------------------------------------------------------------
       For Each ap As AGrillePattern In SourceWindow.AllGrillePatterns
           ' Markers are stripped before re-tagging so repeated passes do not pile up *OLD*
           ' suffixes.
           ap.DisplayName = ap.DisplayName.Replace("New ", "")
           ap.DisplayName = ap.DisplayName.Replace("*OLD*", "")

           ' A hidden pattern is tagged when a visible pattern with another GPI has the same
           ' display name. Example: hidden New Colonial and visible Colonial give hidden
           ' Colonial*OLD*. Patterns later in the list still carry New when compared, so matches
           ' depend on list order.
           If ap.Visible = False Then

               For Each p As AGrillePattern In SourceWindow.AllGrillePatterns
                   If p.DisplayName = ap.DisplayName AndAlso p.GPI <> ap.GPI AndAlso p.Visible = True Then
                       ap.DisplayName = ap.DisplayName & "*OLD*"
                   End If
               Next

           End If

       Next
       'End v16.2 Part W
       '-----------------------------------------------------------------------

   End Sub
   ''' <summary>
   ''' Runs base grille app filtering, then passes the single grille app to the grids library class.
   ''' </summary>
   Public Overrides Sub GrilleAppQuestionFiltering(ByVal SourceGA As AGrilleApp)

       MyBase.GrilleAppQuestionFiltering(SourceGA)

       Dim args(0) As Object
       args(0) = SourceGA
       Me.LibraryObject.RunPKLibraryClassFunction(1008, "GrilleAppQuestionFiltering_Grids", "GrilleAppQuestionFiltering_Grids", args)

   End Sub

   ''' <summary>
   ''' Visits every question group through the setStopType overload for question groups, then
   ''' recurses into each sub-unit so the whole window tree is covered; a window with no sub-units
   ''' ends the recursion.
   ''' </summary>
   Private Sub setStopType(ByVal oWindow As AWindow)
       For Each qg As QuestionGroup In oWindow.QuestionGroups
           setStopType(qg)
       Next
       For Each oSubUnit As Window In oWindow.SubUnits
           setStopType(oSubUnit)
       Next
   End Sub
End Class
