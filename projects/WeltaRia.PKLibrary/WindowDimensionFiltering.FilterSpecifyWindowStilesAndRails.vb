' Filters a window's option dimensions by deciding which answers are visible, which one is current
' and which dimensions show at all. FilterSpecifyWindowStilesAndRails goes through each glass
' sub-unit of the source window. It shows only the stile and rail answers that PK_LookupAttribute
' under key "320" returns "True" for, using a profile code chosen from the transom type, sash
' material and model. It then copies the first glass unit's picks onto later units and fills the
' sides a window shape lacks from the sides it keeps. FilterSashSplit hides sash split answers by
' product line and passes a list to ValidateInternalAnswers. FilterBottomBevel shows and relabels
' the bottom bevel dimension for sash kits and for jambliner-only hung units.
Partial Public Class WindowDimensionFiltering
  Inherits VSAPKLibrary

#Region "Option Dimension Filter Methods"


  Public Sub FilterSpecifyWindowStilesAndRails(ByVal SourceWindow As AWindow)

    ' The transom check, sash material and model are read once from the source window and then
    ' applied to every glass sub-unit in the loop below.
    Dim booIsSwingingDoorTransom As Boolean = CC_IsSwingingDoorTransom(SourceWindow)
    Dim booIsSlidingDoorTransom As Boolean = CC_IsSlidingDoorTransom(SourceWindow)
    Dim booIsDoubleSingleHungTransom As Boolean = CC_IsDoubleSingleHungTransom(SourceWindow)

    ' Both values are backend names and are compared below by exact string match, so any other
    ' spelling leaves the profile codes empty.
    Dim strSashMaterial As String = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Sash Material", True, "")
    Dim strModelType As String = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Model", True, "")
    Dim CC_IsDevServer As Boolean = CC_IsUserOnDevServer(SourceWindow)

    'Specify Window Profile Dimenions
    Dim dimWindowStilesAndRailsOptionDimension As Dimension
    ' Nothing happens unless this dimension exists, has a current answer and that answer is
    ' visible.
    dimWindowStilesAndRailsOptionDimension = SourceWindow.Dimensions("Modify Window Stiles and Rails")
    If (dimWindowStilesAndRailsOptionDimension IsNot Nothing) AndAlso (dimWindowStilesAndRailsOptionDimension.CurrentAnswer IsNot Nothing) Then
      If dimWindowStilesAndRailsOptionDimension.CurrentAnswer.Visible Then

        ' When the dimension is visible and its current answer's backend name contains "Yes", each
        ' glass unit is filtered; otherwise the Else branch hides the four stile and rail
        ' dimensions on every glass unit.
        If dimWindowStilesAndRailsOptionDimension.Visible AndAlso dimWindowStilesAndRailsOptionDimension.CurrentAnswer.BackendName.Contains("Yes") Then


          'Look for Glass Units
          Dim GlassList As WindowList
          Dim Window As Window
          ' The glass sub-units are collected into a list so that GlassList(0) can act as the
          ' reference unit whose picks the later units copy.
          GlassList = New WindowList()

          '-- Cycle through the SubList to find the glass units
          For Each Window In CommonConstants.FindSubUnits(SourceWindow, "Glass")
            GlassList.Add(Window)
          Next

          'modify individual dimensions based on Sash Material and Jamb Profile selections
          Dim SubUnitCount As Single = 0
          Dim currentGlass As AWindow

          For Each currentGlass In GlassList
            SubUnitCount += 1
            ' Position and count are joined, so the second of three glass units gives "2:3". This
            ' text is the lookup column for the ULS2 and URS2 stile values, so those values can
            ' differ by the unit's position.
            Dim AttributeComparer As String = CStr(SubUnitCount) & ":" & CStr(GlassList.Count)

            ' The four Window stile and rail dimensions are dereferenced without checks just
            ' below, so each glass unit must carry them; the Specify dimensions are touched only
            ' when a Custom answer is current.
            Dim DimCurrentWindowTopRail As Dimension = currentGlass.Dimensions("Window Top Rail")
            Dim DimCurrentWindowLeftStile As Dimension = currentGlass.Dimensions("Window Left Stile")
            Dim DimCurrentWindowRightStile As Dimension = currentGlass.Dimensions("Window Right Stile")
            Dim DimCurrentWindowBottomRail As Dimension = currentGlass.Dimensions("Window Bottom Rail")
            Dim DimCurrentSpecifyWindowTopRail As Dimension = currentGlass.Dimensions("Specify Window Top Rail")
            Dim DimCurrentSpecifyWindowLeftStile As Dimension = currentGlass.Dimensions("Specify Window Left Stile")
            Dim DimCurrentSpecifyWindowRightStile As Dimension = currentGlass.Dimensions("Specify Window Right Stile")
            Dim DimCurrentSpecifyWindowBottomRail As Dimension = currentGlass.Dimensions("Specify Window Bottom Rail")

            ' The codes stay empty when no branch below matches, for example on any window that is
            ' not a swinging door transom; the lookups are then made with the empty code.
            Dim strCurrentFilteredWindowTopRail As String = ""
            Dim strCurrentFilteredWindowLeftStile As String = ""
            Dim strCurrentFilteredWindowRightStile As String = ""
            Dim strCurrentFilteredWindowBottomRail As String = ""

            ' Each pass first makes the four dimensions visible and unlocked again. This clears
            ' the hidden state set by the side-mirroring steps and the lock set in the transom
            ' case on an earlier call.
            DimCurrentWindowTopRail.Visible = True
            DimCurrentWindowLeftStile.Visible = True
            DimCurrentWindowRightStile.Visible = True
            DimCurrentWindowBottomRail.Visible = True

            DimCurrentWindowTopRail.Locked = False
            DimCurrentWindowLeftStile.Locked = False
            DimCurrentWindowRightStile.Locked = False
            DimCurrentWindowBottomRail.Locked = False

            ' Profile codes are set only for swinging door transoms. Wood with Match Traditional
            ' Profile gets one set of four codes. Extruded gets one of two sets depending on
            ' whether the model matches the traditional or the inswing door profile.
            If booIsSwingingDoorTransom Then
              If (strSashMaterial = "Wood") Then
                If (strModelType = "Match Traditional Profile") Then
                  strCurrentFilteredWindowTopRail = "HTR"
                  strCurrentFilteredWindowLeftStile = "LS6"
                  strCurrentFilteredWindowRightStile = "RS6"
                  strCurrentFilteredWindowBottomRail = "HBR"
                End If
              ElseIf (strSashMaterial = "Extruded") Then
                If strModelType = "Match Traditional Profile" Then
                  strCurrentFilteredWindowTopRail = "UTR1"
                  strCurrentFilteredWindowLeftStile = "ULS1"
                  strCurrentFilteredWindowRightStile = "URS1"
                  strCurrentFilteredWindowBottomRail = "UBR1"
                ElseIf strModelType = "Match Inswing Door Profile" Then
                  strCurrentFilteredWindowTopRail = "UTR2"
                  strCurrentFilteredWindowLeftStile = "ULS2"
                  strCurrentFilteredWindowRightStile = "URS2"
                  strCurrentFilteredWindowBottomRail = "UBR2"
                End If
              End If

            End If

            ' All answers are hidden first, so the loops below make visible only those answers
            ' that the lookup approves.
            DimCurrentWindowTopRail.Answers.HideAllAnswers()
            DimCurrentWindowLeftStile.Answers.HideAllAnswers()
            DimCurrentWindowRightStile.Answers.HideAllAnswers()
            DimCurrentWindowBottomRail.Answers.HideAllAnswers()

            'Top rail
            For Each ItemAnswer As Answer In DimCurrentWindowTopRail.Answers
              ' The lookup takes the source window, key "320", the profile code, the answer's
              ' backend name and a column. An answer becomes visible only when the "-" column
              ' returns exactly the text "True".
              Dim fltMaxDimension As String = PK_LookupAttribute(SourceWindow, "320", strCurrentFilteredWindowTopRail, ItemAnswer.BackendName, "-")
              If (fltMaxDimension = "True") Then

                ItemAnswer.Visible = True

                ' Only the UTR2 code overrides the answer's FloatValue, taken from the "Value"
                ' column, and only when that text is numeric; otherwise the existing FloatValue
                ' stays.
                If (strCurrentFilteredWindowTopRail = "UTR2") Then
                  Dim strCurrentSelectedValue As String = PK_LookupAttribute(SourceWindow, "320", strCurrentFilteredWindowTopRail, ItemAnswer.BackendName, "Value")
                  If IsNumeric(strCurrentSelectedValue) Then ItemAnswer.FloatValue = CSng(strCurrentSelectedValue)
                End If

              End If
            Next

            ' Validation runs after the answer visibility is settled. The copy from the first unit
            ' below runs after it and can then replace the current answer.
            ValidateCurrentDimension(DimCurrentWindowTopRail, currentGlass)

            ' For each unit after the first, the top rail copies the first unit's current answer
            ' by backend name. This needs the first unit's answer to be visible and this unit's
            ' answer of the same name to exist and be visible; otherwise the unit keeps its own
            ' pick. GlassList(0) is handled first in the loop, so its answer has already been
            ' filtered in this call.
            If GlassList.Count > 1 AndAlso currentGlass IsNot GlassList(0) AndAlso GlassList(0).Dimensions(DimCurrentWindowTopRail.BackendName) IsNot Nothing AndAlso _
                          GlassList(0).Dimensions(DimCurrentWindowTopRail.BackendName).CurrentAnswer IsNot Nothing AndAlso _
                          GlassList(0).Dimensions(DimCurrentWindowTopRail.BackendName).CurrentAnswer.Visible AndAlso _
                  currentGlass.Dimensions(DimCurrentWindowTopRail.BackendName).Answers(GlassList(0).Dimensions(DimCurrentWindowTopRail.BackendName).CurrentAnswerBackendName) IsNot Nothing AndAlso _
                  currentGlass.Dimensions(DimCurrentWindowTopRail.BackendName).Answers(GlassList(0).Dimensions(DimCurrentWindowTopRail.BackendName).CurrentAnswerBackendName).Visible Then

              DimCurrentWindowTopRail.CurrentAnswer = DimCurrentWindowTopRail.Answers(GlassList(0).Dimensions(DimCurrentWindowTopRail.BackendName).CurrentAnswerBackendName)
            End If

            'Left Stile
            For Each ItemAnswer As Answer In DimCurrentWindowLeftStile.Answers
              ' The left stile is filtered the same way as the top rail, with its own profile
              ' code.
              Dim fltMaxDimension As String = PK_LookupAttribute(SourceWindow, "320", strCurrentFilteredWindowLeftStile, ItemAnswer.BackendName, "-")
              If (fltMaxDimension = "True") Then
                ItemAnswer.Visible = True

                ' For ULS2 the FloatValue is read from the AttributeComparer column rather than
                ' "Value", so a unit at position "1:2" and one at "2:2" can get different numbers.
                If (strCurrentFilteredWindowLeftStile = "ULS2") Then
                  Dim strCurrentSelectedValue As String = PK_LookupAttribute(SourceWindow, "320", strCurrentFilteredWindowLeftStile, ItemAnswer.BackendName, AttributeComparer)
                  If IsNumeric(strCurrentSelectedValue) Then ItemAnswer.FloatValue = CSng(strCurrentSelectedValue)
                End If


              End If
            Next

            ValidateCurrentDimension(DimCurrentWindowLeftStile, currentGlass)

            ' The left stile copies the first unit's pick under the same conditions as the top
            ' rail.
            If GlassList.Count > 1 AndAlso currentGlass IsNot GlassList(0) AndAlso GlassList(0).Dimensions(DimCurrentWindowLeftStile.BackendName) IsNot Nothing AndAlso _
          GlassList(0).Dimensions(DimCurrentWindowLeftStile.BackendName).CurrentAnswer IsNot Nothing AndAlso _
          GlassList(0).Dimensions(DimCurrentWindowLeftStile.BackendName).CurrentAnswer.Visible AndAlso _
                  currentGlass.Dimensions(DimCurrentWindowLeftStile.BackendName).Answers(GlassList(0).Dimensions(DimCurrentWindowLeftStile.BackendName).CurrentAnswerBackendName) IsNot Nothing AndAlso _
                  currentGlass.Dimensions(DimCurrentWindowLeftStile.BackendName).Answers(GlassList(0).Dimensions(DimCurrentWindowLeftStile.BackendName).CurrentAnswerBackendName).Visible Then

              DimCurrentWindowLeftStile.CurrentAnswer = DimCurrentWindowLeftStile.Answers(GlassList(0).Dimensions(DimCurrentWindowLeftStile.BackendName).CurrentAnswerBackendName)

            End If

            'Right Stile
            For Each ItemAnswer As Answer In DimCurrentWindowRightStile.Answers
              ' The right stile is filtered the same way, and URS2 also reads its value from the
              ' position column.
              Dim fltMaxDimension As String = PK_LookupAttribute(SourceWindow, "320", strCurrentFilteredWindowRightStile, ItemAnswer.BackendName, "-")
              If (fltMaxDimension = "True") Then
                ItemAnswer.Visible = True
                If (strCurrentFilteredWindowRightStile = "URS2") Then
                  Dim strCurrentSelectedValue As String = PK_LookupAttribute(SourceWindow, "320", strCurrentFilteredWindowRightStile, ItemAnswer.BackendName, AttributeComparer)
                  If IsNumeric(strCurrentSelectedValue) Then ItemAnswer.FloatValue = CSng(strCurrentSelectedValue)
                End If

              End If
            Next

            ValidateCurrentDimension(DimCurrentWindowRightStile, currentGlass)

            ' The right stile takes the first unit's left stile answer, with "Left" replaced by
            ' "Right" in its backend name. This check has no test that excludes GlassList(0), so
            ' the first unit also takes the mirror of its own left pick when that answer is
            ' visible.
            If GlassList.Count > 1 Then
              If (GlassList(0).Dimensions(DimCurrentWindowLeftStile.BackendName) IsNot Nothing) AndAlso _
                  GlassList(0).Dimensions(DimCurrentWindowLeftStile.BackendName).CurrentAnswer IsNot Nothing AndAlso _
                  (GlassList(0).Dimensions(DimCurrentWindowLeftStile.BackendName).CurrentAnswer.Visible) Then

                If (currentGlass.Dimensions(DimCurrentWindowRightStile.BackendName).Answers(Replace(GlassList(0).Dimensions(DimCurrentWindowLeftStile.BackendName).CurrentAnswerBackendName, "Left", "Right")) IsNot Nothing) AndAlso _
                   (currentGlass.Dimensions(DimCurrentWindowRightStile.BackendName).Answers(Replace(GlassList(0).Dimensions(DimCurrentWindowLeftStile.BackendName).CurrentAnswerBackendName, "Left", "Right")).Visible) Then

                  DimCurrentWindowRightStile.CurrentAnswer = DimCurrentWindowRightStile.Answers(Replace(GlassList(0).Dimensions(DimCurrentWindowLeftStile.BackendName).CurrentAnswerBackendName, "Left", "Right"))


                End If
              End If
            End If

            'Bottom Rail
            For Each ItemAnswer As Answer In DimCurrentWindowBottomRail.Answers
              ' The bottom rail is filtered the same way, and UBR2 reads its value from the
              ' "Value" column like UTR2.
              Dim fltMaxDimension As String = PK_LookupAttribute(SourceWindow, "320", strCurrentFilteredWindowBottomRail, ItemAnswer.BackendName, "-")
              If (fltMaxDimension = "True") Then
                ItemAnswer.Visible = True

                If (strCurrentFilteredWindowBottomRail = "UBR2") Then
                  Dim strCurrentSelectedValue As String = PK_LookupAttribute(SourceWindow, "320", strCurrentFilteredWindowBottomRail, ItemAnswer.BackendName, "Value")
                  If IsNumeric(strCurrentSelectedValue) Then ItemAnswer.FloatValue = CSng(strCurrentSelectedValue)
                End If

              End If
            Next

            ValidateCurrentDimension(DimCurrentWindowBottomRail, currentGlass)

            ' The bottom rail copies the first unit's pick by backend name under the same
            ' conditions as the top rail.
            If GlassList.Count > 1 AndAlso currentGlass IsNot GlassList(0) AndAlso GlassList(0).Dimensions(DimCurrentWindowBottomRail.BackendName) IsNot Nothing AndAlso _
                          GlassList(0).Dimensions(DimCurrentWindowBottomRail.BackendName).CurrentAnswer IsNot Nothing AndAlso _
                          GlassList(0).Dimensions(DimCurrentWindowBottomRail.BackendName).CurrentAnswer.Visible AndAlso _
                  currentGlass.Dimensions(DimCurrentWindowBottomRail.BackendName).Answers(GlassList(0).Dimensions(DimCurrentWindowBottomRail.BackendName).CurrentAnswerBackendName) IsNot Nothing AndAlso _
                  currentGlass.Dimensions(DimCurrentWindowBottomRail.BackendName).Answers(GlassList(0).Dimensions(DimCurrentWindowBottomRail.BackendName).CurrentAnswerBackendName).Visible Then

              DimCurrentWindowBottomRail.CurrentAnswer = DimCurrentWindowBottomRail.Answers(GlassList(0).Dimensions(DimCurrentWindowBottomRail.BackendName).CurrentAnswerBackendName)
            End If


            ' A current answer whose backend name contains "Custom" makes the matching Specify
            ' dimension visible. These four lines assume each dimension now has a current answer.
            If (DimCurrentWindowTopRail.CurrentAnswer.BackendName.Contains("Custom")) Then DimCurrentSpecifyWindowTopRail.Visible = True
            If (DimCurrentWindowBottomRail.CurrentAnswer.BackendName.Contains("Custom")) Then DimCurrentSpecifyWindowBottomRail.Visible = True
            If (DimCurrentWindowLeftStile.CurrentAnswer.BackendName.Contains("Custom")) Then DimCurrentSpecifyWindowLeftStile.Visible = True
            If (DimCurrentWindowRightStile.CurrentAnswer.BackendName.Contains("Custom")) Then DimCurrentSpecifyWindowRightStile.Visible = True

            'This Region Filters out what needs to be hidden and visible considering the window type

            Dim booHasLeftStile As Boolean = True
            ' The flags start as a full four-sided sash and are narrowed by shape. The If chain
            ' after the Select runs only its first matching branch, so the fixed-fan and transom
            ' branches are reached only when both stiles are still present.
            Dim booHasRightStile As Boolean = True
            Dim booHasTopRail As Boolean = True
            Dim booHasBottomRail As Boolean = True
            Dim booIsFixed As Boolean = False
            Dim booIsDoor As Boolean = False
            Dim booIsSlider As Boolean = False
            Dim booIsTransom As Boolean = False

            ' The shape is read from SourceWindow, not from the glass unit, so every glass unit
            ' gets the same case. Shapes not listed keep all four sides and set no flags, so no
            ' branch below changes them.
            Select Case SourceWindow.Shape

              Case WindowTypes.AWNING,
                    WindowTypes.CASEMENT,
                    WindowTypes.FLAIR,
                    WindowTypes.PICTURE_BOW_WINDOW

                ' For these shapes the facing side loses its stile: Left facing drops the left
                ' stile and Right facing drops the right one. Any other facing keeps both stiles.
                Select Case SourceWindow.Facing
                  Case FacingTypes.Left
                    booHasLeftStile = False
                  Case FacingTypes.Right
                    booHasRightStile = False
                End Select

              ' These shapes keep only the top rail, which sends them to the branch that copies
              ' the top rail onto the other three sides.
              Case WindowTypes.FIXED_TRANSOM,
                   WindowTypes.PICTURE,
                   WindowTypes.PICTURE_SLIDER

                booHasLeftStile = False
                booHasRightStile = False
                booHasBottomRail = False

              ' The fixed fan sets three flags together. They are tested together only by the
              ' fixed-door-slider branch, and the shape keeps all four sides, so the earlier
              ' branches skip it.
              Case WindowTypes.FIXED_FAN

                booIsFixed = True
                booIsDoor = True
                booIsSlider = True

              ' These shapes drop both stiles but keep both rails, so the stiles are filled from
              ' the top rail.
              Case WindowTypes.BAY_BOW_WINDOW,
                   WindowTypes.BOW,
                   WindowTypes.CHANNEL_DIVIDER,
                   WindowTypes.DORMER,
                   WindowTypes.GARDEN_DOOR

                booHasLeftStile = False
                booHasRightStile = False

              Case WindowTypes.DOOR_OPTIONS,
                   WindowTypes.FRENCH_DOOR,
                   WindowTypes.SLIDING_DOOR,
                   WindowTypes.TERRACE_DOOR,
                   WindowTypes.VENTS

                ' These shapes keep all four sides, so they reach the transom branch, where the
                ' right stile follows the left.
                booIsTransom = True

            End Select

            ' When only the right stile remains, the left stile is set to the right stile's
            ' mirrored answer and its FloatValue, and is then hidden. The missing side thus
            ' carries the same size without being shown. Nothing changes if the mirrored answer is
            ' missing or was filtered out above.
            If booHasLeftStile = False And booHasRightStile = True Then

              If DimCurrentWindowRightStile.Visible AndAlso (DimCurrentWindowRightStile.CurrentAnswer IsNot Nothing) AndAlso _
                (DimCurrentWindowRightStile.CurrentAnswer.Visible) Then

                ' The mirrored name swaps "Right" for "Left" in the right stile's current backend
                ' name.
                Dim DimLeftStileReplacement As Answer = DimCurrentWindowLeftStile.Answers(Replace(DimCurrentWindowRightStile.CurrentAnswer.BackendName, "Right", "Left"))

                If DimCurrentWindowLeftStile.Visible AndAlso (DimLeftStileReplacement IsNot Nothing) AndAlso (DimLeftStileReplacement.Visible) Then
                  DimCurrentWindowLeftStile.Answers.HideAllAnswers()
                  DimLeftStileReplacement.Visible = True
                  DimLeftStileReplacement.FloatValue = DimCurrentWindowRightStile.CurrentAnswer.FloatValue
                  DimCurrentWindowLeftStile.CurrentAnswer = DimLeftStileReplacement
                  DimCurrentWindowLeftStile.Visible = False
                  ValidateCurrentDimension(DimCurrentWindowLeftStile, Nothing)
                End If
              End If
            ElseIf booHasLeftStile = True And booHasRightStile = False Then

              ' This mirrors the case above: the right stile is filled from the left stile's
              ' answer with "Left" replaced by "Right", then hidden.
              If DimCurrentWindowLeftStile.Visible AndAlso (DimCurrentWindowLeftStile.CurrentAnswer IsNot Nothing) AndAlso _
                (DimCurrentWindowLeftStile.CurrentAnswer.Visible) Then

                Dim DimRightStileReplacement As Answer = DimCurrentWindowRightStile.Answers(Replace(DimCurrentWindowLeftStile.CurrentAnswer.BackendName, "Left", "Right"))

                If DimCurrentWindowRightStile.Visible AndAlso (DimRightStileReplacement IsNot Nothing) AndAlso (DimRightStileReplacement.Visible) Then
                  DimCurrentWindowRightStile.Answers.HideAllAnswers()
                  DimRightStileReplacement.Visible = True
                  DimRightStileReplacement.FloatValue = DimCurrentWindowLeftStile.CurrentAnswer.FloatValue
                  DimCurrentWindowRightStile.CurrentAnswer = DimRightStileReplacement
                  DimCurrentWindowRightStile.Visible = False
                  ValidateCurrentDimension(DimCurrentWindowRightStile, Nothing)
                End If
              End If
            ElseIf booHasLeftStile = False And booHasRightStile = False And booHasBottomRail = True Then

              ' With both stiles absent and a bottom rail kept, each stile takes the top rail's
              ' answer renamed from "Top Rail" to "Left Stile" or "Right Stile", plus the top
              ' rail's FloatValue, and is then hidden. Both stiles must hold visible current
              ' answers before either one is replaced.
              If (DimCurrentWindowRightStile.Visible AndAlso DimCurrentWindowRightStile.CurrentAnswer IsNot Nothing AndAlso DimCurrentWindowRightStile.CurrentAnswer.Visible) _
                  And DimCurrentWindowLeftStile.Visible AndAlso DimCurrentWindowLeftStile.CurrentAnswer IsNot Nothing AndAlso DimCurrentWindowLeftStile.CurrentAnswer.Visible Then

                Dim DimLeftStileReplacement As Answer = DimCurrentWindowLeftStile.Answers(Replace(DimCurrentWindowTopRail.CurrentAnswer.BackendName, "Top Rail", "Left Stile"))

                If DimCurrentWindowLeftStile.Visible AndAlso (DimLeftStileReplacement IsNot Nothing) AndAlso (DimLeftStileReplacement.Visible) Then
                  DimCurrentWindowLeftStile.Answers.HideAllAnswers()
                  DimLeftStileReplacement.Visible = True
                  DimLeftStileReplacement.FloatValue = DimCurrentWindowTopRail.CurrentAnswer.FloatValue
                  DimCurrentWindowLeftStile.CurrentAnswer = DimLeftStileReplacement
                  DimCurrentWindowLeftStile.Visible = False
                  ValidateCurrentDimension(DimCurrentWindowLeftStile, Nothing)
                End If

                ' The same variable is reused to hold the right stile's replacement.
                DimLeftStileReplacement = DimCurrentWindowRightStile.Answers(Replace(DimCurrentWindowTopRail.CurrentAnswer.BackendName, "Top Rail", "Right Stile"))

                If DimCurrentWindowRightStile.Visible AndAlso (DimLeftStileReplacement IsNot Nothing) AndAlso (DimLeftStileReplacement.Visible) Then
                  DimCurrentWindowRightStile.Answers.HideAllAnswers()
                  DimLeftStileReplacement.Visible = True
                  DimLeftStileReplacement.FloatValue = DimCurrentWindowTopRail.CurrentAnswer.FloatValue
                  DimCurrentWindowRightStile.CurrentAnswer = DimLeftStileReplacement
                  DimCurrentWindowRightStile.Visible = False
                  ValidateCurrentDimension(DimCurrentWindowRightStile, Nothing)
                End If
              End If

            ElseIf booHasLeftStile = False And booHasRightStile = False And booHasBottomRail = False Then

              ' With only a top rail left, the other three sides take the top rail answer with
              ' "Top" replaced by "Left", "Right" or "Bottom", plus its FloatValue. Unlike the
              ' branches above, they stay visible and are validated against currentGlass.
              If (DimCurrentWindowRightStile.Visible AndAlso DimCurrentWindowRightStile.CurrentAnswer IsNot Nothing AndAlso DimCurrentWindowRightStile.CurrentAnswer.Visible) And _
                DimCurrentWindowLeftStile.Visible AndAlso DimCurrentWindowLeftStile.CurrentAnswer IsNot Nothing AndAlso DimCurrentWindowLeftStile.CurrentAnswer.Visible And _
                DimCurrentWindowBottomRail.Visible AndAlso DimCurrentWindowBottomRail.CurrentAnswer IsNot Nothing AndAlso DimCurrentWindowBottomRail.CurrentAnswer.Visible Then

                Dim DimLeftStileReplacement As Answer = DimCurrentWindowLeftStile.Answers(Replace(DimCurrentWindowTopRail.CurrentAnswer.BackendName, "Top", "Left"))

                If (DimCurrentWindowLeftStile.Visible) AndAlso (DimLeftStileReplacement IsNot Nothing) AndAlso (DimLeftStileReplacement.Visible) Then
                  DimCurrentWindowLeftStile.Answers.HideAllAnswers()
                  DimLeftStileReplacement.Visible = True
                  DimLeftStileReplacement.FloatValue = DimCurrentWindowTopRail.CurrentAnswer.FloatValue
                  DimCurrentWindowLeftStile.CurrentAnswer = DimLeftStileReplacement
                  ValidateCurrentDimension(DimCurrentWindowLeftStile, currentGlass)
                End If

                DimLeftStileReplacement = DimCurrentWindowRightStile.Answers(Replace(DimCurrentWindowTopRail.CurrentAnswer.BackendName, "Top", "Right"))

                If (DimCurrentWindowRightStile.Visible) AndAlso (DimLeftStileReplacement IsNot Nothing) AndAlso (DimLeftStileReplacement.Visible) Then
                  DimCurrentWindowRightStile.Answers.HideAllAnswers()
                  DimLeftStileReplacement.Visible = True
                  DimLeftStileReplacement.FloatValue = DimCurrentWindowTopRail.CurrentAnswer.FloatValue
                  DimCurrentWindowRightStile.CurrentAnswer = DimLeftStileReplacement
                  ValidateCurrentDimension(DimCurrentWindowRightStile, currentGlass)
                End If

                ' The bottom rail's name is built from the top rail's name by replacing "Top" with
                ' "Bottom", so it depends on the word "Top" being in that name.
                DimLeftStileReplacement = DimCurrentWindowBottomRail.Answers(Replace(DimCurrentWindowTopRail.CurrentAnswer.BackendName, "Top", "Bottom"))

                If (DimCurrentWindowBottomRail.Visible) AndAlso (DimLeftStileReplacement IsNot Nothing) AndAlso (DimLeftStileReplacement.Visible) Then
                  DimCurrentWindowBottomRail.Answers.HideAllAnswers()
                  DimLeftStileReplacement.Visible = True
                  DimLeftStileReplacement.FloatValue = DimCurrentWindowTopRail.CurrentAnswer.FloatValue
                  DimCurrentWindowBottomRail.CurrentAnswer = DimLeftStileReplacement
                  ValidateCurrentDimension(DimCurrentWindowBottomRail, currentGlass)
                End If

              End If
            ElseIf booIsFixed And booIsDoor And booIsSlider Then

              ' The fixed fan fills all three other sides from the top rail. The stiles are
              ' renamed by replacing the whole phrase "Top Rail", while the bottom rail replaces
              ' just "Top". All three sides stay visible.
              If (DimCurrentWindowRightStile.Visible AndAlso DimCurrentWindowRightStile.CurrentAnswer IsNot Nothing AndAlso DimCurrentWindowRightStile.CurrentAnswer.Visible) And _
                DimCurrentWindowLeftStile.Visible AndAlso DimCurrentWindowLeftStile.CurrentAnswer IsNot Nothing AndAlso DimCurrentWindowLeftStile.CurrentAnswer.Visible And _
                DimCurrentWindowBottomRail.Visible AndAlso DimCurrentWindowBottomRail.CurrentAnswer IsNot Nothing AndAlso DimCurrentWindowBottomRail.CurrentAnswer.Visible Then

                Dim DimLeftStileReplacement As Answer = DimCurrentWindowLeftStile.Answers(Replace(DimCurrentWindowTopRail.CurrentAnswer.BackendName, "Top Rail", "Left Stile"))

                If (DimCurrentWindowLeftStile.Visible) AndAlso (DimLeftStileReplacement IsNot Nothing) AndAlso (DimLeftStileReplacement.Visible) Then
                  DimCurrentWindowLeftStile.Answers.HideAllAnswers()
                  DimLeftStileReplacement.Visible = True
                  DimLeftStileReplacement.FloatValue = DimCurrentWindowTopRail.CurrentAnswer.FloatValue
                  DimCurrentWindowLeftStile.CurrentAnswer = DimLeftStileReplacement
                  ValidateCurrentDimension(DimCurrentWindowLeftStile, currentGlass)
                End If

                DimLeftStileReplacement = DimCurrentWindowRightStile.Answers(Replace(DimCurrentWindowTopRail.CurrentAnswer.BackendName, "Top Rail", "Right Stile"))

                If (DimCurrentWindowRightStile.Visible) AndAlso (DimLeftStileReplacement IsNot Nothing) AndAlso (DimLeftStileReplacement.Visible) Then
                  DimCurrentWindowRightStile.Answers.HideAllAnswers()
                  DimLeftStileReplacement.Visible = True
                  DimLeftStileReplacement.FloatValue = DimCurrentWindowTopRail.CurrentAnswer.FloatValue
                  DimCurrentWindowRightStile.CurrentAnswer = DimLeftStileReplacement
                  ValidateCurrentDimension(DimCurrentWindowRightStile, currentGlass)
                End If

                DimLeftStileReplacement = DimCurrentWindowBottomRail.Answers(Replace(DimCurrentWindowTopRail.CurrentAnswer.BackendName, "Top", "Bottom"))

                If (DimCurrentWindowBottomRail.Visible) AndAlso (DimLeftStileReplacement IsNot Nothing) AndAlso (DimLeftStileReplacement.Visible) Then
                  DimCurrentWindowBottomRail.Answers.HideAllAnswers()
                  DimLeftStileReplacement.Visible = True
                  DimLeftStileReplacement.FloatValue = DimCurrentWindowTopRail.CurrentAnswer.FloatValue
                  DimCurrentWindowBottomRail.CurrentAnswer = DimLeftStileReplacement
                  ValidateCurrentDimension(DimCurrentWindowBottomRail, currentGlass)
                End If

              End If
            ElseIf booIsTransom Then

              ' For door and vent shapes, the right stile is set to the left stile's mirrored
              ' answer and locked. Its other answers are not hidden first, and the lock is cleared
              ' again at the start of this unit's next pass.
              If (DimCurrentWindowLeftStile.Visible AndAlso DimCurrentWindowLeftStile.CurrentAnswer IsNot Nothing AndAlso DimCurrentWindowLeftStile.CurrentAnswer.Visible) Then
                Dim DimLeftStileReplacement As Answer = DimCurrentWindowRightStile.Answers(Replace(DimCurrentWindowLeftStile.CurrentAnswer.BackendName, "Left", "Right"))

                If (DimCurrentWindowRightStile.Visible) AndAlso (DimLeftStileReplacement IsNot Nothing) AndAlso (DimLeftStileReplacement.Visible) Then
                  DimLeftStileReplacement.Visible = True
                  DimLeftStileReplacement.FloatValue = DimCurrentWindowLeftStile.CurrentAnswer.FloatValue
                  DimCurrentWindowRightStile.CurrentAnswer = DimLeftStileReplacement
                  DimCurrentWindowRightStile.Locked = True
                  ValidateCurrentDimension(DimCurrentWindowRightStile, currentGlass)
                End If

              End If
            End If

          Next

        Else
          'return list of all window subunits
          Dim GlassList As WindowList
          ' The glass units are collected again here, because the list in the Yes branch is out of
          ' scope.
          Dim Window As Window
          GlassList = New WindowList()

          '-- Cycle through the SubList to find the glass units
          For Each Window In CommonConstants.FindSubUnits(SourceWindow, "Glass")
            GlassList.Add(Window)
          Next

          For Each currentGlass As AWindow In GlassList
            Dim DimCurrentWindowTopRail As Dimension = currentGlass.Dimensions("Window Top Rail")
            Dim DimCurrentWindowLeftStile As Dimension = currentGlass.Dimensions("Window Left Stile")
            Dim DimCurrentWindowRightStile As Dimension = currentGlass.Dimensions("Window Right Stile")
            Dim DimCurrentWindowBottomRail As Dimension = currentGlass.Dimensions("Window Bottom Rail")

            ' Only visibility changes here; the current answers, answer visibility and locks are
            ' left as they were.
            DimCurrentWindowTopRail.Visible = False
            DimCurrentWindowLeftStile.Visible = False
            DimCurrentWindowRightStile.Visible = False
            DimCurrentWindowBottomRail.Visible = False

          Next
        End If
      End If
    End If


  End Sub

  ''' <summary>
  ''' Every sash split answer is shown first, then some are hidden by product checks tested in
  ''' order. The first matching branch wins, so a triple slider never reaches the hung checks, and a
  ''' Forgent hung unit never reaches the vinyl or Windquest branches.
  ''' </summary>
  Public Sub FilterSashSplit(ByVal SourceWindow As AWindow)
    Dim CC_IsVinyl As Boolean = CSSharedFunctions.CC_IsVinyl(SourceWindow)
    Dim CC_IsWindquest As Boolean = CSSharedFunctions.CC_IsWindquest(SourceWindow)
    Dim CC_IsForgent As Boolean = CSSharedFunctions.CC_IsForgent(SourceWindow)
    Dim CC_IsTripleSlider As Boolean = CSSharedFunctions.CC_IsTripleSlider(SourceWindow)
    Dim CC_IsTripleSliding As Boolean = CSSharedFunctions.CC_IsTripleSliding(SourceWindow)
    Dim CC_IsDoubleHung As Boolean = CSSharedFunctions.CC_IsDoubleHung(SourceWindow)
    Dim CC_IsSingleHung As Boolean = CSSharedFunctions.CC_IsSingleHung(SourceWindow)
    Dim CC_IsDoubleHungBay As Boolean = CSSharedFunctions.CC_IsDoubleHungBay(SourceWindow)
    Dim CC_IsSingleHungBay As Boolean = CSSharedFunctions.CC_IsSingleHungBay(SourceWindow)
    Dim CC_IsKit As Boolean = CSSharedFunctions.CC_IsSashKit(SourceWindow)
    Dim CC_IsPocketWindow As Boolean = CSSharedFunctions.CC_IsPocketWindow(SourceWindow)
    Dim CC_IsDevServer As Boolean = CSSharedFunctions.CC_IsUserOnDevServer(SourceWindow)

    'Sash Split Filtering
    Dim dimSashSplit As Dimension
    ' questionList is filled only for Forgent hung units; in every other case it reaches
    ' ValidateInternalAnswers empty.
    Dim questionList As List(Of String)
    dimSashSplit = SourceWindow.Dimensions("Sash Split")
    questionList = New List(Of String)
    ' When the Sash Split dimension is missing, no answer is shown or hidden, yet
    ' ValidateInternalAnswers below is still called with the Nothing value.
    If (dimSashSplit IsNot Nothing) Then
      ' Showing all answers first resets any hiding left by an earlier call, so each branch below
      ' only needs to hide answers.
      dimSashSplit.Answers.ShowAllAnswers()

      ' A non-vinyl triple slider loses one answer and keeps the rest.
      If CC_IsTripleSlider And Not CC_IsVinyl Then
        dimSashSplit.Answers.SetVisible(False, "1/3 - 1/3 - 1/30.3333333")

      ElseIf CC_IsDoubleHung Or CC_IsSingleHung Or CC_IsDoubleHungBay Or CC_IsSingleHungBay Or CC_IsKit Or CC_IsPocketWindow Then

        ' The Forgent branch hides nothing here; its three named answers go to
        ' ValidateInternalAnswers through questionList instead.
        If CC_IsForgent Then
          questionList.Add("Cottage 1/3 - 2/30.6667")
          questionList.Add("Custom")
          questionList.Add("Reverse Cottage 2/3 - 1/30.3333")

        ElseIf CC_IsVinyl And Not CC_IsWindquest Then

          ' A vinyl unit that is not Windquest loses two answers.
          dimSashSplit.Answers.SetVisible(False, "Cottage 2/5 - 3/50.6")
          dimSashSplit.Answers.SetVisible(False, "Reverse Cottage 3/5 - 2/50.4")

        ElseIf CC_IsWindquest Then

          ' A Windquest unit loses five answers, which include Custom.
          dimSashSplit.Answers.SetVisible(False, "Cottage 1/3 - 2/30.6667")
          dimSashSplit.Answers.SetVisible(False, "Cottage 2/5 - 3/50.6")
          dimSashSplit.Answers.SetVisible(False, "Custom")
          dimSashSplit.Answers.SetVisible(False, "Reverse Cottage 2/3 - 1/30.3333")
          dimSashSplit.Answers.SetVisible(False, "Reverse Cottage 3/5 - 2/50.4")

        Else

          ' All other hung, kit and pocket units lose three answers.
          dimSashSplit.Answers.SetVisible(False, "Cottage 1/3 - 2/30.6667")
          dimSashSplit.Answers.SetVisible(False, "Reverse Cottage 2/3 - 1/30.3333")
          dimSashSplit.Answers.SetVisible(False, "Reverse Cottage 3/5 - 2/50.4")

        End If

      End If
    End If

    'Cases where answers are not supported
    ValidateInternalAnswers(SourceWindow, dimSashSplit, questionList, False)
  End Sub
  ''' <summary>
  ''' The bevel dimension is shown only for sash kits, and for double or single hung units whose
  ''' Unit Type is "Jambliner Only". For every other window the dimension is left exactly as it was.
  ''' </summary>
  Public Sub FilterBottomBevel(ByVal Sourcewindow As Window)

    Dim strSeriesName As String = Sourcewindow.SeriesName
    Dim strUnitType As String = GetQuestionCurrentBackEndValue(Sourcewindow, "Unit", "Unit Type", True, "")
    Dim booIsKit As Boolean = CC_IsSashKit(Sourcewindow)
    Dim booIsDoubleHung As Boolean = CC_IsDoubleHung(Sourcewindow)
    Dim booIsSingleHung As Boolean = CC_IsSingleHung(Sourcewindow)
    'Side frame bevel hiding
    If (booIsKit Or ((booIsDoubleHung Or booIsSingleHung) And (strUnitType = "Jambliner Only"))) Then
      Dim DimBevelOption As Dimension = Sourcewindow.Dimensions("Bottom Bevel")

      If (DimBevelOption IsNot Nothing) Then
        DimBevelOption.Visible = True
        DimBevelOption.Answers.ShowAllAnswers()

        ' The degree is kept as text so it can go into the display name and into the sibling
        ' answer's name. Frac2Num gives the Single that is stored as the FloatValue.
        Dim strBevelDegree As String = "14"
        Dim sngBevelDegree As Single = Frac2Num(strBevelDegree)

        ' With "14" this label becomes "Standard Bevel (14 Degree)". The code assumes the
        ' dimension has an answer named "Standard Bevel".
        DimBevelOption.Answers("Standard Bevel").DisplayName = "Standard Bevel" & " (" & strBevelDegree & " Degree)"
        DimBevelOption.Answers("Standard Bevel").FloatValue = sngBevelDegree
        ' The dimension's Value is updated only when Standard Bevel is already the current answer,
        ' so another current pick keeps its own value.
        If DimBevelOption.CurrentAnswer Is DimBevelOption.Answers("Standard Bevel") Then DimBevelOption.Value = sngBevelDegree

        ' Classic Series, Ultra Series and every non-kit window are cut down to Standard Bevel
        ' alone. Kits in other series keep their other answers, apart from the one hidden next.
        If strSeriesName = "Classic Series" Or strSeriesName = "Ultra Series" Or Not booIsKit Then
          For Each ItemAnswer As Answer In DimBevelOption.Answers
            If Not ItemAnswer.BackendName = "Standard Bevel" Then
              ItemAnswer.Visible = False
            End If
          Next
        End If
        ' The answer named "14 Degree" is hidden when it exists, since the Standard Bevel label
        ' now shows that same angle.
        If DimBevelOption.Answers(strBevelDegree & " Degree") IsNot Nothing Then
          DimBevelOption.Answers(strBevelDegree & " Degree").Visible = False
        End If

        ' Standard Bevel is set as the fallback only when nothing is selected. A current answer
        ' that the steps above hid stays current.
        If DimBevelOption.CurrentAnswer Is Nothing Then DimBevelOption.CurrentAnswer = DimBevelOption.Answers("Standard Bevel")

      End If

    End If
  End Sub

#End Region

End Class
