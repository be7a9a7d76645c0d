' Works out which answers the Screen question may offer for a window, and whether two
' retractable-screen follow-up questions are shown. It does this by classifying the window with
' the CC_Is helpers and reading other answers from the backend. Filter_CSScreen classifies the
' window and computes a size-based flag for standard retractable screens. It then picks a filter
' group, adds a unit-type suffix and shows the answers that attribute table "136" marks True for
' that group. After that it applies stop-part and translation rules that can replace the current
' answer. Filter_RecessedHeadLocation and Filter_RetractableCover read the backend Screen answer
' and can only switch their question on, never off. Every method ends with
' ValidateCurrentQuestion.
Option Strict Off
Option Explicit On

Imports WeltaRia.PKLibrary.CommonConstants
Imports ZALDETIA.Debug
Imports WeltaRia.CommonSharedFunctions
Imports WeltaRia

Partial Public Class WindowQuestionFiltering_Hardware_Accessories
	Inherits VSAPKLibrary


       ''' <summary>
       ''' Screen is ByRef and may be Nothing for a stand-alone component-parts screen; in that case
       ''' the classification and filter group are still computed, but every step that touches
       ''' Screen is skipped. Windows that are not casement-family, tilt-turn, basement or hopper
       ''' return early. In the exit test, And binds tighter than Or, so an AllStat window returns
       ''' even when it is one of those types.
       ''' </summary>
       Private Sub Filter_CSScreen(ByVal SourceWindow As AWindow, ByRef Screen As Question)
           'case #49129
           If Screen Is Nothing And Not CC_IsStandAloneComponentPartsScreen(SourceWindow) Then Exit Sub

           ' Each window-type and series flag below is computed once from SourceWindow (not from
           ' its top parent) and reused by the size checks, the filter-group chain and the stop
           ' rules.
           Dim Inswing As Boolean
           Dim InswingFrenchCasement As Boolean
           Dim Awning As Boolean
           Dim Casement As Boolean


           Dim FrenchCasement As Boolean
           Dim CasementBay As Boolean
           Dim CasementBow As Boolean
           Dim TiltTurn As Boolean
           Dim Hopper As Boolean
           Dim Basement As Boolean
           Dim AllStat As Boolean
           Dim Ultra As Boolean
           Dim Heritage As Boolean


           Dim Vivante As Boolean
           Dim Classic As Boolean
           Dim F4500 As Boolean
           Dim VistaLuxe As Boolean
           Dim VistaLuxeAL As Boolean
           Dim Stops As Boolean
           Dim XLCasement As Boolean
           Dim SpringScreenConversionKit As Boolean
           Dim Octagon As Boolean
           Dim EPPushOut As Boolean
           Dim FilterGroup As String
           Dim Component_CurrentBackEndValue As String
           Dim Component_Part_CurrentBackEndValue As String
           Dim CSScreen_CurrentBackEndValue As String
           Dim Hinging_CurrentBackEndValue As String
           Dim Answer As Answer
           Dim ParentWindow As Window
           Dim UnitType_CurrentBackEndValue As String
           Dim Prep As String
           ' CasementFlag groups awning, casement, French casement, bow, bay and both inswing
           ' kinds; it only feeds the early-exit test.
           Dim CasementFlag As Boolean
           ' MezzoFlag is set by series name, and it takes precedence over the push-out groups
           ' when the filter group is chosen.
           Dim MezzoFlag As Boolean
           ' LH_RH_STD_Flag starts True and is cleared by any rule that disqualifies the size or
           ' type. When it ends False, the retractable answers are hidden and group PO1 cannot be
           ' chosen.
           Dim LH_RH_STD_Flag As Boolean
           Dim LuxeFlipPushOutFlag As Boolean


           'go up to the top most parent
           ParentWindow = SourceWindow
           Do While Not ParentWindow.ParentWindow Is Nothing
               ParentWindow = ParentWindow.ParentWindow
           Loop

           'initialize local vars
           CasementFlag = False
           ' Every flag and string is reset on entry because the method keeps no state between
           ' calls.
           EPPushOut = False
           MezzoFlag = False
           LuxeFlipPushOutFlag = False
           ' This flag is the only one that starts True; every later rule can only turn it off.
           LH_RH_STD_Flag = True
           FilterGroup = ""
           Prep = ""
           Inswing = CC_IsInswingCasement(SourceWindow)
           InswingFrenchCasement = CC_IsInswingFrenchCasement(SourceWindow)
           Awning = CC_IsAwning(SourceWindow)
           Casement = CC_IsCasement(SourceWindow)
           FrenchCasement = CC_IsFrenchCasement(SourceWindow)
           CasementBay = CC_IsCasementBay(SourceWindow)
           CasementBow = CC_IsCasementBow(SourceWindow)
           TiltTurn = CC_IsTiltTurn(SourceWindow)
           Hopper = CC_IsHopper(SourceWindow)
           Basement = CC_IsBasement(SourceWindow)
           AllStat = CC_IsAllStat(SourceWindow)
           Ultra = CC_IsUltra(SourceWindow)
           Heritage = CC_IsHeritage(SourceWindow)
           Vivante = CC_IsVivante(SourceWindow)
           Classic = CC_IsClassic(SourceWindow)
           F4500 = CC_Is4500(SourceWindow)
           VistaLuxe = CC_IsVistaLuxe(SourceWindow)
           VistaLuxeAL = CC_IsVistaLuxeAL(SourceWindow)
           Stops = CC_IsComponentPartsStops(SourceWindow)
           XLCasement = CC_IsXLCasement(SourceWindow)
           SpringScreenConversionKit = CC_IsSpringScreenConversionKit(SourceWindow)
           Octagon = CC_IsOctagon(SourceWindow)
           If Awning Or Casement Or FrenchCasement Or CasementBow _
              Or CasementBay Or Inswing Or InswingFrenchCasement Then
               ' This flag is used only in the exit test that follows; after that test, the
               ' casement types are checked individually.
               CasementFlag = True
           End If

           'if not of a certain window type, then exit sub
           If Not CasementFlag And Not TiltTurn And Not Basement And Not Hopper Or AllStat Then Exit Sub

           'retreive the current value from the backend for the Model question
           Component_CurrentBackEndValue = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Model", True, "")


           'retreive the current value from the backend for the Unit Type question
           UnitType_CurrentBackEndValue = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Unit Type", True, "")

           'retreive the current value from the backend for the Component_Part question
           Component_Part_CurrentBackEndValue = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Component Part", True, "")

           'retreive the current value from the backend for the Which Piece question
           CSScreen_CurrentBackEndValue = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Which Piece", True, "")

           'retreive the current value from the backend for the Hinging question
           Hinging_CurrentBackEndValue = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Hinging", True, "")
           '#41688
           If SourceWindow.SeriesName.ToString().Contains("Windquest") Or SourceWindow.SeriesName.ToString().Contains("Latitude") Or SourceWindow.SeriesName.ToString().Contains("Forgent") Then
               ' Contains is case-sensitive and matches anywhere in the series name, so any series
               ' whose name includes one of these three words counts as Mezzo.
               MezzoFlag = True
           End If


           ' Contains also matches "EP Push Out", so both push-out models take the push-out size
           ' branch below, while "Crank Out" models do not.
           If Component_CurrentBackEndValue.Contains("Push Out") Then
               LuxeFlipPushOutFlag = True
           End If

           'check the window type #30673
           Select Case SourceWindow.WindowType
               ' Only this window type sets EPPushOut. Because of the check further down,
               ' LH_RH_STD_Flag can survive only for this window type, so the size limits below
               ' matter only for it.
               Case WindowTypes.SWPlusCS
                   EPPushOut = True
           End Select

           ' Push-out branch: bow and bay windows are disqualified outright. Other windows are
           ' compared against width and height limits, with Ultra using slightly larger limits. A
           ' Width of -1 skips every check, so an unknown size keeps the flag. The last two rules
           ' tie the height limit to the width. For example, a non-Ultra window 18.0 wide and 80
           ' tall fails, because 18.0 < 18.625 and 80 > 70.5. At 30 wide the same height passes,
           ' because 80 is not above 94.5.
           If (LuxeFlipPushOutFlag) Then

               If (CasementBow Or CasementBay) Then
                   LH_RH_STD_Flag = False
               End If

               ' Ultra push-out limits: width 17.25 to 74.25, height at least 12.875, and a
               ' maximum height of 94.875 from width 18.75 up or 70.875 below that.
               If (Ultra) Then
                   If (SourceWindow.Width < 17.25 And SourceWindow.Width <> -1) Then
                       LH_RH_STD_Flag = False
                   End If
                   If (SourceWindow.Width > 74.25 And SourceWindow.Width <> -1) Then
                       LH_RH_STD_Flag = False
                   End If
                   If (SourceWindow.Height < 12.875 And SourceWindow.Width <> -1) Then
                       LH_RH_STD_Flag = False
                   End If
                   If (SourceWindow.Width >= 18.75 And SourceWindow.Width <> -1) And (SourceWindow.Height > 94.875 And SourceWindow.Width <> -1) Then
                       LH_RH_STD_Flag = False
                   End If
                   If (SourceWindow.Width < 18.75 And SourceWindow.Width <> -1) And (SourceWindow.Height > 70.875 And SourceWindow.Width <> -1) Then
                       LH_RH_STD_Flag = False
                   End If

               Else
                   ' Non-Ultra push-out limits: width 17.125 to 74.125, height at least 12.5, and
                   ' a maximum height of 94.5 from width 18.625 up or 70.5 below that.
                   If (SourceWindow.Width < 17.125 And SourceWindow.Width <> -1) Then
                       LH_RH_STD_Flag = False
                   End If
                   If (SourceWindow.Width > 74.125 And SourceWindow.Width <> -1) Then
                       LH_RH_STD_Flag = False
                   End If
                   If (SourceWindow.Height < 12.5 And SourceWindow.Width <> -1) Then
                       LH_RH_STD_Flag = False
                   End If
                   If (SourceWindow.Width >= 18.625 And SourceWindow.Width <> -1) And (SourceWindow.Height > 94.5 And SourceWindow.Width <> -1) Then
                       LH_RH_STD_Flag = False
                   End If
                   If (SourceWindow.Width < 18.625 And SourceWindow.Width <> -1) And (SourceWindow.Height > 70.5 And SourceWindow.Width <> -1) Then
                       LH_RH_STD_Flag = False
                   End If

               End If


           ElseIf Not Ultra And Not F4500 And Not Heritage And Not Classic Or FrenchCasement Then
               ' This branch is reached only for models without "Push Out". The condition
               ' evaluates as (not Ultra, 4500, Heritage or Classic) Or FrenchCasement. So any
               ' other series, or any French casement, is disqualified without size checks.
               LH_RH_STD_Flag = False

           Else
               ' Model names are compared exactly here, so a model other than these three
               ' crank-out values leaves the flag unchanged. For example, a Classic "Crank Out"
               ' window 19.0 wide fails the 19.25 minimum.
               If (Component_CurrentBackEndValue = "Crank Out") Then
                   If (Ultra) Then
                       ' Ultra crank-out limits follow the same five-rule pattern, with the
                       ' tall/short height split at width 20.3125.
                       If (SourceWindow.Width < 18.8125 And SourceWindow.Width <> -1) Then
                           LH_RH_STD_Flag = False
                       End If
                       If (SourceWindow.Width > 75.8125 And SourceWindow.Width <> -1) Then
                           LH_RH_STD_Flag = False
                       End If
                       If (SourceWindow.Height < 14.09375 And SourceWindow.Width <> -1) Then
                           LH_RH_STD_Flag = False
                       End If
                       If (SourceWindow.Width >= 20.3125 And SourceWindow.Width <> -1) And (SourceWindow.Height > 96.09375 And SourceWindow.Width <> -1) Then
                           LH_RH_STD_Flag = False
                       End If
                       If (SourceWindow.Width < 20.3125 And SourceWindow.Width <> -1) And (SourceWindow.Height > 72.09375 And SourceWindow.Width <> -1) Then
                           LH_RH_STD_Flag = False
                       End If
                   Else
                       ' Non-Ultra crank-out limits split the maximum height at width 20.75:
                       ' 95.71875 at or above that width, 71.71875 below it.
                       If (SourceWindow.Width < 19.25 And SourceWindow.Width <> -1) Then
                           LH_RH_STD_Flag = False
                       End If
                       If (SourceWindow.Width > 76.25 And SourceWindow.Width <> -1) Then
                           LH_RH_STD_Flag = False
                       End If
                       If (SourceWindow.Height < 13.71875 And SourceWindow.Width <> -1) Then
                           LH_RH_STD_Flag = False
                       End If
                       If (SourceWindow.Width >= 20.75 And SourceWindow.Width <> -1) And (SourceWindow.Height > 95.71875 And SourceWindow.Width <> -1) Then
                           LH_RH_STD_Flag = False
                       End If
                       If (SourceWindow.Width < 20.75 And SourceWindow.Width <> -1) And (SourceWindow.Height > 71.71875 And SourceWindow.Width <> -1) Then
                           LH_RH_STD_Flag = False
                       End If

                   End If
               ElseIf (Component_CurrentBackEndValue = "EP Crank Out") Then
                   ' EP crank-out limits apply to all series alike; Ultra is not distinguished
                   ' here.
                   If (SourceWindow.Width < 19.4375 And SourceWindow.Width <> -1) Then
                       LH_RH_STD_Flag = False
                   End If
                   If (SourceWindow.Width > 76.4375 And SourceWindow.Width <> -1) Then
                       LH_RH_STD_Flag = False
                   End If
                   If (SourceWindow.Height < 14.09375 And SourceWindow.Width <> -1) Then
                       LH_RH_STD_Flag = False
                   End If
                   If (SourceWindow.Width >= 20.9375 And SourceWindow.Width <> -1) And (SourceWindow.Height > 96.09375 And SourceWindow.Width <> -1) Then
                       LH_RH_STD_Flag = False
                   End If
                   If (SourceWindow.Width < 20.9375 And SourceWindow.Width <> -1) And (SourceWindow.Height > 72.09375 And SourceWindow.Width <> -1) Then
                       LH_RH_STD_Flag = False
                   End If
               ElseIf (Component_CurrentBackEndValue = "XL Crank Out") Then
                   ' XL crank-out has the largest limits of the three crank-out models, with the
                   ' height split at width 21.3125.
                   If (SourceWindow.Width < 19.8125 And SourceWindow.Width <> -1) Then
                       LH_RH_STD_Flag = False
                   End If
                   If (SourceWindow.Width > 76.8125 And SourceWindow.Width <> -1) Then
                       LH_RH_STD_Flag = False
                   End If
                   If (SourceWindow.Height < 14.46875 And SourceWindow.Width <> -1) Then
                       LH_RH_STD_Flag = False
                   End If
                   If (SourceWindow.Width >= 21.3125 And SourceWindow.Width <> -1) And (SourceWindow.Height > 96.46875 And SourceWindow.Width <> -1) Then
                       LH_RH_STD_Flag = False
                   End If
                   If (SourceWindow.Width < 21.3125 And SourceWindow.Width <> -1) And (SourceWindow.Height > 72.46875 And SourceWindow.Width <> -1) Then
                       LH_RH_STD_Flag = False
                   End If
               End If
           End If

           ' Applied after the size rules, so the flag survives only for the EP push-out window
           ' type, whatever the size checks concluded.
           If (Not EPPushOut) Then
               LH_RH_STD_Flag = False
           End If

           ' A spring screen conversion kit never offers the standard retractable answers.
           If SpringScreenConversionKit Then
               LH_RH_STD_Flag = False
           End If

           ' The first matching branch wins, so the order decides ties. For example, a 4500
           ' tilt-turn with Hinging "VH" reaches "4500TT1" only because the "<> VH" test just
           ' before it failed. A VistaLuxe casement that is not Mezzo lands on "VL1" only after
           ' the SC4 branch has excluded VistaLuxe.
           If Not CC_IsStandAloneComponentPartsScreen(SourceWindow) Then
               If VistaLuxeAL Then
                   If Component_CurrentBackEndValue = "Push Out" Then
                       ' Only VistaLuxeAL distinguishes an exact "Push Out" model; "NO" is an
                       ' ordinary group key passed to the attribute lookup like any other.
                       FilterGroup = "NO"
                   Else
                       FilterGroup = "VLAL1"
                   End If
               ElseIf Vivante Then
                   FilterGroup = "NO"
               ElseIf TiltTurn And Not Ultra And Not F4500 Then
                   FilterGroup = "TT"
               ElseIf TiltTurn And Ultra Then
                   FilterGroup = "UTT"
               ElseIf TiltTurn And F4500 And Hinging_CurrentBackEndValue <> "VH" Then
                   FilterGroup = "4500TT"
               ElseIf TiltTurn And F4500 And Hinging_CurrentBackEndValue = "VH" Then
                   FilterGroup = "4500TT1"
               ElseIf Basement Then
                   FilterGroup = "BS"
               ElseIf Not LuxeFlipPushOutFlag And Not MezzoFlag And Not Inswing And Not InswingFrenchCasement And Not XLCasement And Not VistaLuxe Then
                   ' Windows that are none of push-out, Mezzo, inswing, XL or VistaLuxe fall to
                   ' the standard group here. XL casements are given the same group by the next
                   ' branch.
                   FilterGroup = "SC4"
               ElseIf XLCasement Then
                   FilterGroup = "SC4"
               ElseIf VistaLuxe And (Casement Or Awning) Then
                   FilterGroup = "VL1"
               ElseIf MezzoFlag Then
                   FilterGroup = "SC4-V"
               ElseIf EPPushOut And LH_RH_STD_Flag And Not Inswing And Not InswingFrenchCasement Then
                   ' PO1 needs EPPushOut and a surviving size flag. PO3 is EP push-out without it.
                   ' PO2 is any other outswing window left over, and inswing windows end at IC1.
                   FilterGroup = "PO1"
               ElseIf EPPushOut And Not Inswing And Not InswingFrenchCasement Then
                   FilterGroup = "PO3"
               ElseIf Not Inswing And Not InswingFrenchCasement Then
                   FilterGroup = "PO2"
               Else
                   FilterGroup = "IC1"
               End If
           End If

           ' The stand-alone component-parts screen uses the same chain without the VistaLuxeAL
           ' branch, so VistaLuxeAL windows here are grouped by the remaining rules.
           If CC_IsStandAloneComponentPartsScreen(SourceWindow) Then
               If Vivante Then
                   FilterGroup = "NO"
               ElseIf TiltTurn And Not Ultra And Not F4500 Then
                   FilterGroup = "TT"
               ElseIf TiltTurn And Ultra Then
                   FilterGroup = "UTT"
               ElseIf TiltTurn And F4500 And Hinging_CurrentBackEndValue <> "VH" Then
                   FilterGroup = "4500TT"
               ElseIf TiltTurn And F4500 And Hinging_CurrentBackEndValue = "VH" Then
                   FilterGroup = "4500TT1"
               ElseIf Basement Then
                   FilterGroup = "BS"
               ElseIf Not LuxeFlipPushOutFlag And Not MezzoFlag And Not Inswing And Not InswingFrenchCasement And Not XLCasement And Not VistaLuxe Then
                   FilterGroup = "SC4"
               ElseIf XLCasement Then
                   FilterGroup = "SC4"
               ElseIf VistaLuxe And (Casement Or Awning) Then
                   FilterGroup = "VL1"
               ElseIf MezzoFlag Then
                   FilterGroup = "SC4-V"
               ElseIf EPPushOut And LH_RH_STD_Flag And Not Inswing And Not InswingFrenchCasement Then
                   FilterGroup = "PO1"
               ElseIf EPPushOut And Not Inswing And Not InswingFrenchCasement Then
                   FilterGroup = "PO3"
               ElseIf Not Inswing And Not InswingFrenchCasement Then
                   FilterGroup = "PO2"
               Else
                   FilterGroup = "IC1"
               End If
           End If

           'check for a product group
           If FilterGroup <> "" Then
               'check if the user selected "Frame Only" for the unit buy type
               TestCode(NODE_OUTPUT, "Filter", "Filter_CSScreen- filter Group =""" & FilterGroup &
                       """ Unit Buy Type =""" & UnitType_CurrentBackEndValue & """")

               ' The suffix selects a separate row set in the lookup table. For example, "PO1"
               ' with "Screen Only" becomes "PO1-LS". Unit types not listed, such as "Complete
               ' Unit", keep the bare group.
               Select Case UnitType_CurrentBackEndValue
                   Case "Screen Only"
                       FilterGroup &= "-LS"
                   Case "Sash Only", "Glass Only", "Grille Only"
                       FilterGroup &= "-NS"
                   Case "Frame Only"
                       FilterGroup &= "-FRM"
               End Select
           End If

           ' Every answer is hidden first, then re-shown only when the table "136" lookup, keyed
           ' by filter group and answer backend name, returns exactly the string "True". Any other
           ' value, including an empty one, leaves the answer hidden.
           If FilterGroup <> "" And Not Screen Is Nothing Then
               'hide the lookup screens answers
               Screen.HideAllAnswers()

               'loop thru the answers
               For Each Answer In Screen.Answers
                   'get the current answer attribute value
                   Prep = PK_LookupAttribute(SourceWindow, "136", FilterGroup, Answer.BackendName, "-")
                   'show the answers whose attribute value = TRUE
                   If Prep = "True" Then
                       ' Help images are changed only for answers that were just made visible.
                       Answer.Visible = True

                       'set the help image for push out screens
                       If Answer.BackendName = "Swinging Screen" And (Component_CurrentBackEndValue = "Push Out" Or Component_CurrentBackEndValue = "EP Push Out") Then
                           ' The swinging-screen image is used for both push-out models, matched
                           ' exactly.
                           Answer.HelpImage = "QA\Milenix\Images\Screens\PushOutSwingingScreen.jpg"

                       ElseIf Answer.BackendName = "Retractable Screen" And (Component_CurrentBackEndValue = "Push Out" Or Component_CurrentBackEndValue = "EP Push Out" Or Component_CurrentBackEndValue.Contains("Crank Out")) Then
                           ' Contains("Crank Out") also matches "EP Crank Out" and "XL Crank Out",
                           ' so every crank-out model gets the retractable image.
                           Answer.HelpImage = "QA\Milenix\Images\Screens\PushOutRetractableScreen.jpg"

                       End If

                   End If
               Next Answer
           End If

           If Not Screen Is Nothing Then

               ' Precedence makes this Not(Screen Only, Complete Unit, Mull Kit, or Frame Only
               ' without Mezzo) Or (Frame Only And 4500). For example, "Sash Only" hides the
               ' question, and "Frame Only" hides it for Mezzo or 4500 windows.
               If Not (UnitType_CurrentBackEndValue = "Screen Only" Or UnitType_CurrentBackEndValue = "Complete Unit" Or UnitType_CurrentBackEndValue = "Mull Kit" Or UnitType_CurrentBackEndValue = "Frame Only" And Not MezzoFlag) Or UnitType_CurrentBackEndValue = "Frame Only" And F4500 Then
                   Screen.Visible = False
               End If

               ' The retractable answers are looked up by name and may be absent, so each is
               ' checked for Nothing before it is hidden. This overrides anything the table lookup
               ' showed.
               If Not LH_RH_STD_Flag Then
                   'hide the retractable screen answers
                   If Not Screen.Answers("Retractable Screen") Is Nothing Then
                       Screen.Answers("Retractable Screen").Visible = False
                   End If
                   If Not Screen.Answers("Retractable Screen Prep") Is Nothing Then
                       Screen.Answers("Retractable Screen Prep").Visible = False
                   End If
               End If

               ' Runs after the unit-type rule, so it can only hide more.
               If MezzoFlag And UnitType_CurrentBackEndValue = "Component Part Kit" Then
                   Screen.Visible = False
               End If

               ' Stop component parts can re-show a question hidden above. They run only when a
               ' Which Piece value exists or the part contains 4144 or 4146.
               If Stops And Not MezzoFlag Then
                   If Not Screen Is Nothing Then
                       If CSScreen_CurrentBackEndValue <> "" Or Component_Part_CurrentBackEndValue.Contains("4144") Or Component_Part_CurrentBackEndValue.Contains("4146") Then
                           ' Table "309" is keyed by the component part alone; its result decides
                           ' between the restricted prep list and the 4144/4146 handling.
                           Prep = PK_LookupAttribute(SourceWindow, "309", Component_Part_CurrentBackEndValue, "-", "-")
                           ' For parts not flagged "True" in that table, the question is re-shown
                           ' with only the prep-style answers of the current group. Comparisons
                           ' are exact, so a group carrying a unit-type suffix matches none of
                           ' these branches and leaves every answer hidden.
                           If Prep <> "True" And Not Component_Part_CurrentBackEndValue.Contains("4144") And Not Component_Part_CurrentBackEndValue.Contains("4146") And Not SpringScreenConversionKit Then
                               Screen.Visible = True
                               Screen.HideAllAnswers()
                               If FilterGroup = "IC1" Or FilterGroup = "VL1" Then
                                   Screen.Answers.SetVisible(True, "No Screen - No Prep")
                                   Screen.Answers.SetVisible(True, "Prep Only")
                               ElseIf FilterGroup = "PO1" Then
                                   Screen.Answers.SetVisible(True, "No Screen - No Prep")
                                   Screen.Answers.SetVisible(True, "Retractable Screen Prep")
                                   Screen.Answers.SetVisible(True, "Swinging Screen Prep")
                               ElseIf FilterGroup = "PO2" Then
                                   Screen.Answers.SetVisible(True, "No Screen - No Prep")
                               ElseIf FilterGroup = "PO3" Then
                                   Screen.Answers.SetVisible(True, "No Screen - No Prep")
                                   Screen.Answers.SetVisible(True, "Swinging Screen Prep")
                               ElseIf FilterGroup = "SC4" Then
                                   Screen.Answers.SetVisible(True, "No Screen - No Prep")
                                   Screen.Answers.SetVisible(True, "Prep Only")
                                   Screen.Answers.SetVisible(True, "Retractable Screen Prep")

                               End If
                           ElseIf Prep = "True" And (Component_Part_CurrentBackEndValue.Contains("4144") Or Component_Part_CurrentBackEndValue.Contains("4146")) Then
                               ' Flagged 4144/4146 parts keep the answers chosen by the table
                               ' "136" pass, except Prep Only.
                               Screen.Visible = True
                               Screen.Answers("Prep Only").Visible = False
                           ElseIf SpringScreenConversionKit Then
                               ' A spring screen conversion kit only makes the question visible
                               ' again, keeping whatever answers the earlier passes left.
                               Screen.Visible = True
                           End If
                       End If
                   End If
               End If
               ' Translation rule 11 applies only to Frame Only orders with an answer already
               ' chosen. A full-screen answer is swapped for its prep or no-screen equivalent, and
               ' only if that target exists and is visible.
               Dim allowTranslate As Boolean = QATranslate_IsTranslateAllowed(SourceWindow, 11)

               If allowTranslate Then
                   ' Answers that are already prep or no-screen choices are kept. Retractable maps
                   ' to Retractable Screen Prep, VistaLuxe windows map to No Screen, and
                   ' everything else maps to Prep Only.
                   If UnitType_CurrentBackEndValue = "Frame Only" And Not (Screen.CurrentAnswer Is Nothing) Then
                       If Not (Screen.CurrentAnswerBackendName = "Prep Only" Or Screen.CurrentAnswerBackendName = "No Screen - No Prep" Or Screen.CurrentAnswerBackendName = "Retractable Screen Prep" Or Screen.CurrentAnswerBackendName = "No Screen") Then
                           If (Screen.CurrentAnswerBackendName = "Retractable Screen") Then
                               If Not (Screen.Answers("Retractable Screen Prep") Is Nothing) AndAlso Screen.Answers("Retractable Screen Prep").Visible Then
                                   Screen.CurrentAnswer = Screen.Answers("Retractable Screen Prep")
                                   ' Marking the answer as set by the quote engine records that it
                                   ' was not chosen by the user.
                                   Screen.AnsweredBy = AnsweredBy.QuoteEngine
                               End If
                           ElseIf (VistaLuxe) Then
                               If Not (Screen.Answers("No Screen") Is Nothing) AndAlso Screen.Answers("No Screen").Visible Then
                                   Screen.CurrentAnswer = Screen.Answers("No Screen")
                                   Screen.AnsweredBy = AnsweredBy.QuoteEngine
                               End If
                           Else
                               If Not (Screen.Answers("Prep Only") Is Nothing) AndAlso Screen.Answers("Prep Only").Visible Then
                                   Screen.CurrentAnswer = Screen.Answers("Prep Only")
                                   Screen.AnsweredBy = AnsweredBy.QuoteEngine
                               End If
                           End If
                       End If
                   End If
               End If

               ' Translation rule 19 does the same swap for component part kits with stops:
               ' Retractable Screen becomes its prep answer, and Swinging Screen becomes its prep
               ' answer.
               allowTranslate = QATranslate_IsTranslateAllowed(SourceWindow, 19)
               If allowTranslate Then
                   If UnitType_CurrentBackEndValue = "Component Part Kit" And Stops And Not (Screen.CurrentAnswer Is Nothing) Then
                       If Screen.CurrentAnswerBackendName = "Swinging Screen" Or Screen.CurrentAnswerBackendName = "Retractable Screen" Then
                           If (Screen.CurrentAnswerBackendName = "Retractable Screen") Then
                               If Not (Screen.Answers("Retractable Screen Prep") Is Nothing) AndAlso Screen.Answers("Retractable Screen Prep").Visible Then
                                   Screen.CurrentAnswer = Screen.Answers("Retractable Screen Prep")
                                   Screen.AnsweredBy = AnsweredBy.QuoteEngine
                               End If
                           End If

                           ' Re-reads the current answer after the retractable swap, so an answer
                           ' changed just above no longer matches here.
                           If (Screen.CurrentAnswerBackendName = "Swinging Screen") Then
                               If Not (Screen.Answers("Swinging Screen Prep") Is Nothing) AndAlso Screen.Answers("Swinging Screen Prep").Visible Then
                                   Screen.CurrentAnswer = Screen.Answers("Swinging Screen Prep")
                                   Screen.AnsweredBy = AnsweredBy.QuoteEngine
                               End If
                           End If

                       End If
                   End If
               End If

           End If

           'check if the current answer is valid, if not set to UNANSWERED
           ValidateCurrentQuestion(Screen, SourceWindow)

       End Sub

       ''' <summary>
       ''' Shows Recessed Head Location only for Ultra windows whose Model is exactly "Push Out" and
       ''' whose Screen answer contains "Retractable Screen". That test also matches "Retractable
       ''' Screen Prep".
       ''' </summary>
       Private Sub Filter_RecessedHeadLocation(ByVal SourceWindow As AWindow, ByRef RecessedHeadLocation As Question)

           If RecessedHeadLocation Is Nothing Then Exit Sub

           'retrunt the current answer from the backend for the CSScreen_Prep question
           Dim CSScreen_CurrentBackEndvalue As String = GetQuestionCurrentBackEndValue(SourceWindow, "Hardware-Accessories", "Screen", True, "")
           'retrieve the current answer from the backend for the ModelSeries question
           Dim ModelSeries_CurrentBackEndvalue As String = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Model", True, "")
           Dim Ultra As Boolean = CC_IsUltra(SourceWindow)

           'show Recessed Head Location only for Ultra push out windows with a retractable screen
           If ModelSeries_CurrentBackEndvalue = "Push Out" And CSScreen_CurrentBackEndvalue.Contains("Retractable Screen") And Ultra Then '23702
               ' Visibility is only ever set True here; when the condition fails, the question
               ' keeps whatever visibility it already had.
               RecessedHeadLocation.Visible = True
           End If

           'check if the current answer is valid, if not set to UNANSWERED
           ValidateCurrentQuestion(RecessedHeadLocation, SourceWindow)
       End Sub

       ''' <summary>
       ''' Shows Retractable Cover when a retractable screen is chosen, either as the exact Screen
       ''' answer or anywhere in the component product text.
       ''' </summary>
       Private Sub Filter_RetractableCover(ByVal SourceWindow As AWindow, ByRef RetractableCover As Question)

           If RetractableCover Is Nothing Then Exit Sub

           Dim CSScreen_CurrentBackEndvalue As String
           Dim ComponentProduct_CurrentBackEndValue As String
           Dim IncludeWoodParts_CurrentBackEndValue As String
           Dim Vinyl As Boolean

           'retrunt the current answer from the backend for the CSScreen_Prep question
           CSScreen_CurrentBackEndvalue = GetQuestionCurrentBackEndValue(SourceWindow, "Hardware-Accessories", "Screen", True, "")

           'retrieve the current answer from the backend for the Component Product question
           ComponentProduct_CurrentBackEndValue = GetQuestionCurrentBackEndValue(SourceWindow, "Component Parts", "Component Product", True, "")

           'retrieve the current answer from the backend for the Include Wood Parts question
           IncludeWoodParts_CurrentBackEndValue = GetQuestionCurrentBackEndValue(SourceWindow, "Component Parts", "Include Wood Parts", True, "")

           'Retractable Cover applies only when a retractable screen is selected
           If CSScreen_CurrentBackEndvalue = "Retractable Screen" Or ComponentProduct_CurrentBackEndValue.Contains("Retractable Screen") Then '23702
               'exclude Retractable Cover from Vinyl Casement Series
               Vinyl = CC_IsVinyl(SourceWindow)
               ' Vinyl windows are excluded from the window-type route only. The listed types
               ' include double- and single-hung windows as well as the casement family.
               If Not Vinyl Then
                   If (CC_IsInswingCasement(SourceWindow) Or CC_IsInswingFrenchCasement(SourceWindow) Or CC_IsAwning(SourceWindow) Or CC_IsCasement(SourceWindow) Or CC_IsFrenchCasement(SourceWindow) Or CC_IsCasementBay(SourceWindow) Or CC_IsCasementBow(SourceWindow) Or CC_IsDoubleHung(SourceWindow) Or CC_IsSingleHung(SourceWindow)) Then
                       RetractableCover.Visible = True
                   End If
               End If
               ' A component product naming a retractable screen with Include Wood Parts "Yes"
               ' shows the cover even for vinyl or other window types.
               If ComponentProduct_CurrentBackEndValue.Contains("Retractable Screen") And IncludeWoodParts_CurrentBackEndValue = "Yes" Then
                   RetractableCover.Visible = True
               End If
           End If

           'check if the current answer is valid, if not set to UNANSWERED
           ValidateCurrentQuestion(RetractableCover, SourceWindow)
       End Sub


   End Class
