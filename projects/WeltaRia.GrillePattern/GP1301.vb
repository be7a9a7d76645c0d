' Sets up a rectangular grille pattern. It starts every glass's "Applied" questions on their "No"
' answer and hides the Custom grille division answers on some door units. It also fills the
' joinery settings (light spacing limits, octagon offset, checkrail) from the grille questions and
' relabels the "Applied" questions with the bar sizes. GetStandardPatternProperties seeds a
' dictionary with "Typical" and "Typical 1" width/height counts taken from the base class.
' GetDefaultLitePatterns then overwrites those counts from the unit's type, material, series and
' glass size. The counts go in as ByRef array elements, so the lookup methods change the
' dictionary's arrays in place, and GetStandardPatternProperties reads them back to set the
' standard pattern, answer visibility and the dynamic default.
Option Explicit On

Imports System.Math

Imports WeltaRia

Public Class GP1301
  Inherits GrillePattern.RectangleBasePattern

  Public Sub New()
    'nothing to do here!
  End Sub

  ''Additional tasks that must be performed outside the GPs LoadFromDB routine
  ''after GPs have been loaded but before any pattern methods are called.
  ''(this is a good place to set default property values)
  ''We need to set some defaults here.  
  Public Overrides Sub InitializeForPattern()
    ' The base initialization runs first. Then, in every glass, each question whose backend name
    ' contains "Applied" is set to its "No" answer. SetJoineryTypeForPattern later labels "No"
    ' with the first bar size, so a new grille starts on the first bar size. If a question has
    ' several "No" answers the last one wins; if it has none, its current answer is left as it
    ' was.
    MyBase.InitializeForPattern()
    For Each glass As Glass In Me.glass
      For Each Question As Question In glass.Questions
        If Question.BackendName.Contains("Applied") Then
          For Each Answer As Answer In Question.Answers
            If Answer.BackendName = "No" Then
              Question.CurrentAnswer = Answer
            End If
          Next
        End If
      Next
    Next
  End Sub

  ''' <summary>
  ''' All six unit conditions are read once up front. The same hide rules run both before and after
  ''' the base filtering, so this method's final visibility for the Custom answers does not depend
  ''' on what the base call does to them.
  ''' </summary>
  Public Overrides Sub GrillePatternQuestionFiltering(ByVal SourceGlass As Glass)
    Dim blnRunUltra As Boolean = PatternLibrary.CallCustomConditionLibrary("IsUltra", Window)
    Dim blnISCSwingingDoor As Boolean = PatternLibrary.CallCustomConditionLibrary("IsFSCExteriorDoor", Window) 'Ultra SWinging FSC
    Dim blnHasFSCSwingingDoorTransom As Boolean = PatternLibrary.CallCustomConditionLibrary("IsFSCSwingingDoorTransom", Window) 'Ultra SWinging FSC
    Dim blnISCSlidingDoor As Boolean = PatternLibrary.CallCustomConditionLibrary("IsFSCSlidingDoor", Window) 'Ultra Sliding FSC
    Dim blnFSCSlidingDoorTransom As Boolean = PatternLibrary.CallCustomConditionLibrary("IsFSCSlidingDoorTransom", Window) 'Ultra Sliding FSC
    Dim blnK_Door As Boolean = PatternLibrary.CallCustomConditionLibrary("IsNewKDoorPanels", Window) 'K Door
    ' The K-door test takes precedence: a unit that is a new K-door never reaches the Ultra/FSC
    ' branch, even if those conditions are also true.
    If blnK_Door = True Then
      If Not Window.QuestionGroups("Unit") Is Nothing Then
        If Not Window.QuestionGroups("Unit").Questions("Panel Style") Is Nothing Then
          If Not Window.QuestionGroups("Unit").Questions("Panel Style").CurrentAnswer Is Nothing Then 'Colonial
            ' A colonial panel is recognised by the text "COLONIAL" in the Panel Style answer's
            ' HelpDescription. Every object on the way (Unit group, Panel Style question, current
            ' answer, HelpDescription) is checked for Nothing first, and any missing piece just
            ' skips the hiding.
            If (Window.QuestionGroups("Unit").Questions("Panel Style").CurrentAnswer.HelpDescription IsNot Nothing AndAlso Window.QuestionGroups("Unit").Questions("Panel Style").CurrentAnswer.HelpDescription.Contains("COLONIAL")) Then
              'Remove Custom and Specify if colonial.
              SourceGlass.Questions("Grille Division Type").Answers("Custom").Visible = False
              SourceGlass.Questions("Grille Division Type").Answers("Custom Specify").Visible = False
              ' Validation runs after hiding so that a current answer of Custom or Custom Specify,
              ' which is now hidden, gets corrected before the base filtering runs.
              GrillePatternHelperFunctions.ValidateCurrentAnswer(SourceGlass.Questions("Grille Division Type"))
            End If
          End If
        End If
      End If
    ElseIf blnRunUltra And (blnISCSwingingDoor Or blnHasFSCSwingingDoorTransom Or blnISCSlidingDoor Or blnFSCSlidingDoorTransom) Then 'FSC and Ultra
      ' The Ultra branch needs IsUltra together with at least one of the four FSC door or transom
      ' conditions, and then only hides when GAI is 10 or 15.
      If Grilleapp.GAI = 10 Or Grilleapp.GAI = 15 Then
        'Remove Custom and Specify if colonial.
        SourceGlass.Questions("Grille Division Type").Answers("Custom").Visible = False
        SourceGlass.Questions("Grille Division Type").Answers("Custom Specify").Visible = False
        GrillePatternHelperFunctions.ValidateCurrentAnswer(SourceGlass.Questions("Grille Division Type"))
      End If
    End If

    ' The base filtering runs between the two hide passes, with the Custom answers already hidden
    ' and the current answer validated.
    MyBase.GrillePatternQuestionFiltering(SourceGlass)

    ' The second pass repeats the same tests and hides the same two answers, but it does not
    ' validate the current answer again.
    If blnK_Door = True Then 
      'And Remove Custom and Specify Bar Locations when pattern is re-triggered.
      If Not Window.QuestionGroups("Unit") Is Nothing Then
        If Not Window.QuestionGroups("Unit").Questions("Panel Style") Is Nothing Then
          If Not Window.QuestionGroups("Unit").Questions("Panel Style").CurrentAnswer Is Nothing Then 'Colonial
            If (Window.QuestionGroups("Unit").Questions("Panel Style").CurrentAnswer.HelpDescription IsNot Nothing AndAlso Window.QuestionGroups("Unit").Questions("Panel Style").CurrentAnswer.HelpDescription.Contains("COLONIAL")) Then
              'Remove Custom and Specify if colonial.
              SourceGlass.Questions("Grille Division Type").Answers("Custom").Visible = False
              SourceGlass.Questions("Grille Division Type").Answers("Custom Specify").Visible = False
            End If
          End If 'End Panel Style Current Answer
        End If 'End Panel Style Question Nothing
      End If 'End Unit Questionn Group Nothing
    ElseIf blnRunUltra And (blnISCSwingingDoor Or blnHasFSCSwingingDoorTransom Or blnISCSlidingDoor Or blnFSCSlidingDoorTransom) Then 'FSC and Ultra
      If Grilleapp.GAI = 10 Or Grilleapp.GAI = 15 Then
        'Remove Custom and Specify if colonial.
        SourceGlass.Questions("Grille Division Type").Answers("Custom").Visible = False
        SourceGlass.Questions("Grille Division Type").Answers("Custom Specify").Visible = False
      End If
    End If
  End Sub

  ''' <summary>
  ''' Builds on the base joinery settings. The passed JoineryInfo is cast to the rectangle form, so
  ''' the object must really be a JoineryInfoRectangle or the DirectCast throws. All changes go
  ''' through JoineryInfoR, which refers to the same object as JoineryI.
  ''' </summary>
  Public Overrides Sub SetJoineryTypeForPattern(ByVal SourceWindow As AWindow, ByVal SourceGlass As Glass, ByRef JoineryI As BasePatternLibrary.JoineryInfo)
    MyBase.SetJoineryTypeForPattern(SourceWindow, SourceGlass, JoineryI)
    Dim JoineryInfoR As RectangleBasePattern.JoineryInfoRectangle = DirectCast(JoineryI, RectangleBasePattern.JoineryInfoRectangle)

    'grab values from grid plus options
    Dim strFirstBarSize As String = PatternLibrary.GetQuestionCurrentBackEndValue(Grilleapp.Questions("Bar Size"), True, "")
    Dim strSecondBarSize As String = PatternLibrary.GetQuestionCurrentBackEndValue(Grilleapp.Questions("Second Bar Size"), True, "")
    Dim strCustomBarSize As String = PatternLibrary.GetQuestionCurrentBackEndValue(Grilleapp.Questions("Custom Bar Size"), True, "")
    Dim strCusomSecondBarSize As String = PatternLibrary.GetQuestionCurrentBackEndValue(Grilleapp.Questions("Custom Second Bar Size"), True, "")
    Dim strInternalSpacers As String = PatternLibrary.GetQuestionCurrentBackEndValue(Grilleapp.Questions("Internal Spacers"), True, "")
    ' The division type stays "None" when there is no glass or no Grille Division Type question.
    ' With "None", neither MaxDLODistance branch below applies.
    Dim strFindDivisionType As String = "None"
    If (SourceGlass IsNot Nothing AndAlso SourceGlass.Questions("Grille Division Type") IsNot Nothing) Then
      strFindDivisionType = PatternLibrary.GetQuestionCurrentBackEndValue(SourceGlass.Questions("Grille Division Type"), True, "")
    End If

    ' The minimum distance always comes from the grille application. The maximum is only
    ' overridden in the cases below; otherwise it keeps the value the base call gave it.
    JoineryInfoR.MinDLODistance = Grilleapp.MinDistance
    ' With internal spacers present (not "None" or empty) and a division type chosen, the maximum
    ' is 48 for a 5/8" first bar and 68 for any other bar. For example, spacers present, division
    ' type set and bar "5/8""" gives 48.
    If Not (strInternalSpacers = "None") And Not (strInternalSpacers = "") And Not (strFindDivisionType = "None") Then
      If strFirstBarSize = "5/8""" Then
        JoineryInfoR.MaxDLODistance = 48
      Else
        JoineryInfoR.MaxDLODistance = 68
      End If
    Else
      ' Without internal spacers, only GAI 10 with a division type chosen is changed: 68 when the
      ' first bar size contains "Profile", otherwise 48. Any other GAI keeps the base maximum.
      If Grilleapp.GAI = 10 And Not (strFindDivisionType = "None") Then
        If strFirstBarSize.Contains("Profile") Then
          JoineryInfoR.MaxDLODistance = 68
        Else
          JoineryInfoR.MaxDLODistance = 48
        End If
      End If
    End If

    'Craftsmen Pattern
    JoineryInfoR.CustomSpecifyValid = True

    'Math for Jan Style DL
    If Grilleapp.GAI = 20 Then
      'Need to determine and set if classic or soft corner.
      JoineryInfoR.OctagonDivision = RectangleBasePattern.OctagonDivisionType.TwoCord
      ' For GAI 20 the octagon uses two chords. The internal spacer width is the bar thickness
      ' minus two 7/16 corners, but never less than 1/4.
      Dim fltInternalSpacerValue As Single = 0
      Dim fltClassicSoftCornerThickness As Single = 7 / 16

      fltInternalSpacerValue = Grilleapp.BarThickness - (fltClassicSoftCornerThickness * 2)
      fltInternalSpacerValue = Math.Max(fltInternalSpacerValue, 1 / 4)

      ' Set offset
      JoineryInfoR.OctagonOffsetFromCorner = (Grilleapp.BarThickness - fltInternalSpacerValue) / -2
      ' The offset is minus half of (bar thickness − spacer width), plus the same half-width times
      ' tan(22.5°), which is about 0.4142, taken off again. Example: thickness 1 gives spacer
      ' max(0.125, 0.25) = 0.25, then −0.375 − 0.375 × 0.4142 ≈ −0.530.
      JoineryInfoR.OctagonOffsetFromCorner -= (Grilleapp.BarThickness - fltInternalSpacerValue) / 2 * Tan(22.5 / 360 * 2 * PI)
    End If
    ' The glass description is only used as a display prefix for the bar questions below. A
    ' Nothing or empty result leaves the names unprefixed.
    Dim strGlassSetDescription As String = GetGlassDescription(SourceGlass, Window.glass, Window, JoineryI)

    ' Every question whose backend name contains "Applied" is turned into a bar-size choice
    ' between the first bar size ("No") and the second bar size ("Yes"). The backend name is
    ' matched, not the display name, so the loop still finds these questions after their display
    ' names have been rewritten.
    For Each question As Question In SourceGlass.Questions
      'apply custom text to new grid question
      If question.BackendName.Contains("Applied") Then
        ' The Contains test keeps repeated runs from adding the same prefix again and again.
        If Not strGlassSetDescription Is Nothing AndAlso strGlassSetDescription <> "" AndAlso Not question.DisplayName.Contains(strGlassSetDescription) Then
          question.DisplayName = strGlassSetDescription & " " & question.DisplayName
        End If
        ' Display text only: "Applied" becomes "Bar", while the backend name keeps "Applied". The
        ' question is unlocked so it can be answered.
        question.DisplayName = question.DisplayName.Replace("Applied", "Bar")
        question.Locked = False

        ' Answers other than "Yes" and "No" are left alone.
        For Each answer As Answer In question.Answers
          If answer.BackendName = "Yes" Then
            ' If the second bar size is "Custom", the label shows the custom second bar size value
            ' instead. Order 20 puts this answer after the first bar size answer, which has order
            ' 10.
            answer.DisplayName = strSecondBarSize
            If answer.DisplayName = "Custom" Then
              answer.DisplayName = strCusomSecondBarSize
            End If
            answer.Order = 20
            ' The help image is copied only when the Second Bar Size question and its current
            ' answer both exist; otherwise the answer keeps the image it had.
            If Grilleapp.Questions("Second Bar Size") IsNot Nothing Then
              If Grilleapp.Questions("Second Bar Size").CurrentAnswer IsNot Nothing Then
                answer.HelpImage = Grilleapp.Questions("Second Bar Size").CurrentAnswer.HelpImage
              End If
            End If
          ElseIf answer.BackendName = "No" Then
            ' The "No" answer, which InitializeForPattern made the starting answer, shows the
            ' first bar size or, when that is "Custom", the custom bar size value.
            answer.DisplayName = strFirstBarSize
            If answer.DisplayName = "Custom" Then
              answer.DisplayName = strCustomBarSize
            End If
            answer.Order = 10
            If Grilleapp.Questions("Bar Size") IsNot Nothing AndAlso Grilleapp.Questions("Bar Size").CurrentAnswer IsNot Nothing Then
              answer.HelpImage = Grilleapp.Questions("Bar Size").CurrentAnswer.HelpImage
            End If
          End If
        Next

      End If
    Next

    ' logic to check boxes
    If Not (strSecondBarSize = "None") And Not (strSecondBarSize = "") Then
      ' A checkrail is added only when a second bar size is chosen, meaning anything other than
      ' "None" or empty. Its thickness is the second bar size's float value, or the custom second
      ' bar size's float value when the choice is "Custom".
      Dim fltFinalFirstBarSize As Single
      fltFinalFirstBarSize = Grilleapp.Questions("Second Bar Size").CurrentFloatValue
      If strSecondBarSize = "Custom" Then fltFinalFirstBarSize = Grilleapp.Questions("Custom Second Bar Size").CurrentFloatValue
      ' The checkrail sits between two checkrails, HasCheckrail is turned on, and the thickness is
      ' set from the value above.
      JoineryInfoR.CheckrailSetup = RectangleBasePattern.CheckRailSetups.Between2Checkrail
      JoineryInfoR.CheckrailThickness = fltFinalFirstBarSize
      JoineryInfoR.HasCheckrail = True
    End If

  End Sub


  ''Simple Example of how  a custom GrillePattern will be assigned the Custom Standard
  Public Overrides Sub GetStandardPatternProperties(ByVal SourceGlass As Glass, ByRef oStandardProperties As BasePatternLibrary.StandardsProperties)
    'Call Parent Class Behavior
    MyBase.GetStandardPatternProperties(SourceGlass, oStandardProperties)

    ' Both entries start from the base class's counts, so any pattern lookup that assigns nothing
    ' leaves the base values in place. The arrays are always {wide, high}.
    Dim dTypical As New System.Collections.Generic.Dictionary(Of String, Integer())
    dTypical.Add("Typical", New Integer() {oStandardProperties.NumberWide, oStandardProperties.NumberHigh})
    dTypical.Add("Typical 1", New Integer() {oStandardProperties.NumberWide, oStandardProperties.NumberHigh})

    ' GetDefaultLitePatterns writes new counts straight into these two arrays.
    Call GetDefaultLitePatterns(SourceGlass, Window, dTypical)

    'set grille divisions on glass properties
    oStandardProperties.NumberWide = dTypical("Typical")(0)
    oStandardProperties.NumberHigh = dTypical("Typical")(1)
    If oStandardProperties.NumberWide > 0 Then
      oStandardProperties.UseStandardPattern = True
    Else
      oStandardProperties.UseStandardPattern = False
    End If


    ' Without a Grille Division Type question the counts set above are final.
    Dim q As Question = SourceGlass.Questions("Grille Division Type")
    If Not q Is Nothing Then
      ' "Typical" itself does not start with "Typical " (with the trailing space), so only entries
      ' such as "Typical 1" have their answer visibility managed here, and only when that answer
      ' exists.
      For Each k As String In dTypical.Keys
        If k.StartsWith("Typical ") AndAlso q.Answers(k) IsNot Nothing Then
          Select Case k
            ' "Typical 1" is shown only when the RunTypical1GrilleDivisionType condition holds.
            ' Any other such key is always shown.
            Case "Typical 1" : q.Answers(k).Visible = CallCustomConditionLibrary("RunTypical1GrilleDivisionType", Window)
            Case Else : q.Answers(k).Visible = True
          End Select
          ' Whatever the rule above decided, an entry with no lights across (wide ≤ 0) is hidden.
          Dim intWide As Integer = dTypical(k)(0)
          If intWide <= 0 Then
            q.Answers(k).Visible = False
          End If
        End If
      Next
      ' When the shared-library translate check returns True, the question is marked as answered
      ' by the back end before the defaulting tests below look at AnsweredBy.
      If Window.LibraryObject.RunPKLibraryClassFunction(200, "CSSharedFunctions", "QATranslate_IsTranslateAllowed", New Object() {Window, 63}) Then
        q.AnsweredBy = AnsweredBy.BackEnd
      End If
      ' Dynamic defaulting is considered when the shared library says the question's AnsweredBy is
      ' valid for it, or when a user answered it.
      If (Window.LibraryObject.RunPKLibraryClassFunction(200, "CSSharedFunctions", "DynamicDefaulting_IsAnsweredByValid_Question", New Object() {q, Window}) Or q.AnsweredBy = AnsweredBy.User) Then
        Dim strDefaultVal As String = ""
        If Window.LibraryObject.RunPKLibraryClassFunction(200, "CSSharedFunctions", "DynamicDefaulting_IsDynamicDefaultingAllowed_Question", New Object() {q, Window, 1028}) Then
          ' Visibility is already final at this point, so a hidden "Typical 1" is never made the
          ' default. When dynamic defaulting is not allowed, strDefaultVal stays empty and nothing
          ' is set.
          Dim a As Answer = q.Answers("Typical 1")
          If Not a Is Nothing AndAlso a.Visible Then
            strDefaultVal = "Typical 1"
          End If
        End If
        If strDefaultVal <> "" Then
          Window.LibraryObject.RunPKLibraryClassFunction(200, "CSSharedFunctions", "DynamicDefaulting_SetDynamicDefault_Question", New Object() {q, strDefaultVal})
        End If
      End If
      ' If the current answer is a "Typical …" entry present in the dictionary, its counts replace
      ' the "Typical" ones. UseStandardPattern was decided earlier from "Typical" and is not
      ' re-evaluated here.
      If Not q.CurrentAnswer Is Nothing AndAlso q.CurrentAnswer.BackendName.StartsWith("Typical ") AndAlso dTypical.ContainsKey(q.CurrentAnswer.BackendName) Then
        oStandardProperties.NumberWide = dTypical(q.CurrentAnswer.BackendName)(0)
        oStandardProperties.NumberHigh = dTypical(q.CurrentAnswer.BackendName)(1)
      End If
    End If


  End Sub

#Region " Lite Defaulting Methods "

  ''' <summary>
  ''' Picks one named default pattern for "Typical" by testing the unit type through
  ''' CallCustomConditionLibrary in a fixed order; the first branch that matches wins. If no branch
  ''' matches, or the chosen branch makes no call, "Typical" keeps the seeded base counts. "Typical
  ''' 1" is always computed at the end.
  ''' </summary>
  Private Sub GetDefaultLitePatterns(ByVal SourceGlass As Glass, ByVal window As AWindow, ByRef dTypical As Generic.Dictionary(Of String, Integer()))
    ' The Model answer is what the Magnum, Craftsman, Garden-Aire and Viewport tests compare
    ' against. The other three Unit answers drive the sash, hinging and panel-style tests, and
    ' each is "" when missing.
    Dim strMaterial As String = GetQuestionCurrentBackEndValue(window, "Unit", "Model", True, "")
    Dim strMaterial_Sash As String = GetQuestionCurrentBackEndValue(window, "Unit", "Sash Material", True, "")
    Dim strMaterial_Hinging As String = GetQuestionCurrentBackEndValue(window, "Unit", "Hinging", True, "")
    Dim strMaterial_PanelStyle As String = GetQuestionCurrentBackEndValue(window, "Unit", "Panel Style", True, "")
    Dim strHeight As String = ""
    ' The call height and width display names are read only for the "Klear-Vue" and "Remod" text
    ' tests, and stay empty when the dimension or its answer is missing, which makes those tests
    ' false.
    If Not window.Dimensions("Call Height") Is Nothing AndAlso Not window.Dimensions("Call Height").CurrentAnswer Is Nothing Then
      strHeight = window.Dimensions("Call Height").CurrentAnswer.DisplayName
    End If
    Dim strWidth As String = ""
    If Not window.Dimensions("Call Width") Is Nothing AndAlso Not window.Dimensions("Call Width").CurrentAnswer Is Nothing Then
      strWidth = window.Dimensions("Call Width").CurrentAnswer.DisplayName
    End If

    ' The vinyl and K-door flags are read once. blnVinyl picks vinyl against non-vinyl tables in
    ' most branches below.
    Dim blnVinyl As Boolean = CallCustomConditionLibrary("IsVinyl", window)
    Dim blnKDoor As Boolean = CallCustomConditionLibrary("IsNewKDoorPanels", window)

    If CallCustomConditionLibrary("IsDoubleHung", window) Or _
       CallCustomConditionLibrary("IsSingleHung", window) Or _
       CallCustomConditionLibrary("IsPocketWindow", window) Or _
       CallCustomConditionLibrary("IsSashKit", window) Or _
       CallCustomConditionLibrary("IsBasement", window) Then
      ' Vinyl hung and related units use the Windquest table only for the "Windquest Series"
      ' series name, and the general vinyl table otherwise.
      If blnVinyl Then
        If window.SeriesName = "Windquest Series" Then
          Call GetDefaultLitePattern("Windquest SH/DH", SourceGlass, dTypical)
        Else
          Call GetDefaultLitePattern("Vinyl DH/SH", SourceGlass, dTypical)
        End If
      Else
        ' A Model of Magnum or Old World Classic uses the Magnum table before the other non-vinyl
        ' tests.
        If strMaterial = "Magnum" Or strMaterial = "Old World Classic" Then 'Magnum
          Call GetDefaultLitePattern("Magnum", SourceGlass, dTypical)
        ElseIf IsDH3W3H(window) Then 'NonVinyl DH/SH 3x3
          Call GetDefaultLitePattern("3W3H", SourceGlass, dTypical)
        Else
          Call GetDefaultLitePattern("Non-Vinyl DH/SH", SourceGlass, dTypical) 'All DH Vinyl's use same defaults as DHS
        End If
      End If
    ElseIf CallCustomConditionLibrary("IsDoubleHungBay", window) Or _
           CallCustomConditionLibrary("IsSingleHungBay", window) Then
      'Both Vinyl/NonVinyl DHS_Bay use the same default.
      If blnVinyl Then
        If window.SeriesName = "Windquest Series" Then
          Call GetDefaultLitePattern("Windquest SH/DH", SourceGlass, dTypical)
        Else
          Call GetDefaultLitePattern("Vinyl DH/SH", SourceGlass, dTypical)
        End If
      Else
        Call GetDefaultLitePattern("Non-Vinyl DH/SH", SourceGlass, dTypical) 'All DHb Vinyl's use same defaults as DHb
      End If
    ElseIf (CallCustomConditionLibrary("IsCasement", window) OrElse _
            CallCustomConditionLibrary("IsFrenchCasement", window) OrElse _
            CallCustomConditionLibrary("IsInswingCasement", window) OrElse _
            CallCustomConditionLibrary("IsInswingFrenchCasement", window) OrElse _
            CallCustomConditionLibrary("IsAwning", window) OrElse _
            CallCustomConditionLibrary("IsCasementBow", window) OrElse _
            CallCustomConditionLibrary("IsLiftandSlide", window) OrElse _
            CallCustomConditionLibrary("IsTiltTurn", window) OrElse _
            CallCustomConditionLibrary("IsCasementAwningTransom", window) OrElse _
            CallCustomConditionLibrary("IsCasementAwningPicture", window) OrElse _
            CallCustomConditionLibrary("IsMultiSlide", window) OrElse _
            CallCustomConditionLibrary("IsFoldingWindow", window) And strMaterial_PanelStyle = "Full Lite") Then

      'If not vinyl, all use same as Vinyl.
      If window.Shape = WindowTypes.Circle Then
        ' This branch covers the casement-style types. And binds tighter than OrElse, so the "Full
        ' Lite" panel test only qualifies the folding-window check. Circular units always get
        ' 3W3H, whether or not they are vinyl.
        Call GetDefaultLitePattern("3W3H", SourceGlass, dTypical)
      Else
        If blnVinyl Then
          If window.SeriesName = "Windquest Series" Then
            Call GetDefaultLitePattern("Windquest CS/AW", SourceGlass, dTypical)
          Else
            Call GetDefaultLitePattern("Vinyl CS/AW", SourceGlass, dTypical)
          End If
        Else
          Call GetDefaultLitePattern("Non-Vinyl CS/AW", SourceGlass, dTypical)
        End If
      End If
    ElseIf CallCustomConditionLibrary("IsExteriorDoor", window) Or _
           CallCustomConditionLibrary("IsFoldingDoor", window) Or _
           CallCustomConditionLibrary("IsPivotDoor", window) Then
      ' Door types: vinyl doors use XD Vinyl. For non-vinyl doors the Fiberglass sash test comes
      ' first, then Model "Craftsman", then a Full Lite panel style, then Extruded sash, and
      ' anything else uses the raised-panel table.
      If blnVinyl Then
        Call GetDefaultLitePattern("XD Vinyl", SourceGlass, dTypical)
      Else
        ' For a fiberglass sash, a colonial Panel Style's HelpDescription is passed as the pattern
        ' name itself, so its "COLONIAL…W…H" text supplies the counts. A non-colonial style uses
        ' K-Door Std, and a missing group, question or answer sets nothing.
        If strMaterial_Sash = "Fiberglass" Then 'K-Door
          'Set K-Door divisions if Colonial.
          If Not window.QuestionGroups("Unit") Is Nothing Then
            If Not window.QuestionGroups("Unit").Questions("Panel Style") Is Nothing Then
              If Not window.QuestionGroups("Unit").Questions("Panel Style").CurrentAnswer Is Nothing Then 'Colonial
                If (window.QuestionGroups("Unit").Questions("Panel Style").CurrentAnswer.HelpDescription IsNot Nothing AndAlso window.QuestionGroups("Unit").Questions("Panel Style").CurrentAnswer.HelpDescription.Contains("COLONIAL")) Then
                  'K_Door is Custom and Specify if colonial.
                  Call GetDefaultLitePattern(window.QuestionGroups("Unit").Questions("Panel Style").CurrentAnswer.HelpDescription, SourceGlass, dTypical)
                Else
                  'K-Door Standard
                  Call GetDefaultLitePattern("K-Door Std", SourceGlass, dTypical)
                End If
              End If
            End If
          End If
        ElseIf strMaterial = "Craftsman" Then 'Craftsmen
          ' The Craftsman table is chosen by the Hinging backend value: "SDLT" selects the
          ' sidelite table, and every other value selects the non-sidelite one.
          If strMaterial_Hinging = "SDLT" Then 'Sidelite
            Call GetDefaultLitePattern("Craftsman Sidelite", SourceGlass, dTypical)
          Else 'Non-Sidelite
            Call GetDefaultLitePattern("Craftsman Non-Sidelite", SourceGlass, dTypical)
          End If
        ElseIf strMaterial_PanelStyle = "Full Lite" Then  'MakeFullLite
          Call GetDefaultLitePattern("XD Non-Vinyl", SourceGlass, dTypical)
        ElseIf strMaterial_Sash = "Extruded" Then
          ' The 8" cross-rail case is detected by the text `- 8" Cross Rail` inside the Panel
          ' Style backend value.
          If strMaterial_PanelStyle.Contains("- 8"" Cross Rail") Then 'Extruded_8_CrossRail
            Call GetDefaultLitePattern("XD Extruded Raised Panel - 8 inch", SourceGlass, dTypical)
          Else 'Extruded_NonEight_CrossRail
            Call GetDefaultLitePattern("XD Extruded Raised Panel - Non-8 inch", SourceGlass, dTypical)
          End If
        Else
          Call GetDefaultLitePattern("XD Non-Vinyl Raised Panel", SourceGlass, dTypical)
        End If
      End If
    ElseIf CallCustomConditionLibrary("IsSlidingDoor", window) Then
      ' Non-vinyl sliding doors get the GA table for Model Garden-Aire, Model Complementary
      ' Forgent - Wood or the VistaLuxe Collection series, and the VP table for Model Viewport.
      ' Any other non-vinyl model sets nothing here.
      If blnVinyl Then
        Call GetDefaultLitePattern("SP Vinyl", SourceGlass, dTypical)
      Else
        If strMaterial = "Garden-Aire" Or window.SeriesName = "VistaLuxe Collection" Or strMaterial = "Complementary Forgent - Wood" Then
          Call GetDefaultLitePattern("GA", SourceGlass, dTypical)
        ElseIf strMaterial = "Viewport" Then
          Call GetDefaultLitePattern("VP", SourceGlass, dTypical)
        End If
      End If
    ElseIf CallCustomConditionLibrary("IsDoubleSingleHungStudio", window) OrElse _
           CallCustomConditionLibrary("IsDoubleHungStudio", window) OrElse _
           CallCustomConditionLibrary("IsSingleHungStudio", window) OrElse _
           CallCustomConditionLibrary("IsSingleHungTransom", window) OrElse _
           CallCustomConditionLibrary("IsDoubleSingleHungTransom", window) OrElse _
           CallCustomConditionLibrary("IsDoubleHungTransom", window) OrElse _
           CallCustomConditionLibrary("IsSwingingDoorTransom", window) OrElse _
           CallCustomConditionLibrary("IsSlidingDoorTransom", window) Then

      ' Studio and transom types: circular units always get 3W3H. For vinyl, swinging and sliding
      ' door transoms use the transom tables, and the rest use the DH/SH tables.
      If window.Shape = WindowTypes.Circle Then
        Call GetDefaultLitePattern("3W3H", SourceGlass, dTypical)
      Else
        If blnVinyl Then
          If window.SeriesName = "Windquest Series" Then
            'NOTE:  Windquest does not have Nontransom patterns or Bay Pattern defaults.
            If CallCustomConditionLibrary("IsSwingingDoorTransom", window) Or CallCustomConditionLibrary("IsSlidingDoorTransom", window) Then 'Sliding/Swinging Door Transom
              Call GetDefaultLitePattern("Windquest Sliding Door Transom", SourceGlass, dTypical)
            Else ' Standard DH/SH
              Call GetDefaultLitePattern("Windquest DHS", SourceGlass, dTypical)
            End If
          Else
            If CallCustomConditionLibrary("IsSwingingDoorTransom", window) Or CallCustomConditionLibrary("IsSlidingDoorTransom", window) Then 'Sliding/Swinging Door Transom
              Call GetDefaultLitePattern("Vinyl SPT/XDT", SourceGlass, dTypical)
            Else
              ' Vinyl units whose call height or width display name contains "Klear-Vue" use the
              ' Klear-Vue table instead of Vinyl DH/SH.
              If strHeight.Contains("Klear-Vue") Or strWidth.Contains("Klear-Vue") Then 'Klear_View
                Call GetDefaultLitePattern("Klear-Vue", SourceGlass, dTypical)
              Else 'Applies to DH/SH, Studio, Transom
                Call GetDefaultLitePattern("Vinyl DH/SH", SourceGlass, dTypical)
              End If
            End If
          End If
        Else
          Call GetDefaultLitePattern("Non-Vinyl DH/SH", SourceGlass, dTypical) 'Applies to DH/SH, Studio, Nontransom, Transom
        End If
      End If
    ElseIf CallCustomConditionLibrary("IsDoubleSlider", window) Or _
           CallCustomConditionLibrary("IsSingleSlider", window) Then

      ' Double and single sliders choose Windquest or vinyl for vinyl units. Non-vinyl units
      ' choose Remod or Non-Remod from the call dimension display names.
      If blnVinyl Then
        'NOTE : WindQuest has no SlidingBay patterns.
        If window.SeriesName = "Windquest Series" Then
          Call GetDefaultLitePattern("Windquest SL", SourceGlass, dTypical)
        Else
          Call GetDefaultLitePattern("Vinyl SL", SourceGlass, dTypical)
        End If
      Else
        If strHeight.Contains("Remod") Or strWidth.Contains("Remod") Then 'Non-Vinyl SL w/ Remod Bar
          Call GetDefaultLitePattern("Non-Vinyl SL Remod", SourceGlass, dTypical)
        Else 'Non-Vinyl SL Non-Remod
          Call GetDefaultLitePattern("Non-Vinyl SL Non-Remod", SourceGlass, dTypical)
        End If
      End If
    ElseIf CallCustomConditionLibrary("IsTripleSlider", window) Or _
           CallCustomConditionLibrary("IsPictureSlider", window) Then
      If blnVinyl Then
        If window.SeriesName = "Windquest Series" Then
          Call GetDefaultLitePattern("Windquest SL", SourceGlass, dTypical)
        Else
          Call GetDefaultLitePattern("Vinyl SL", SourceGlass, dTypical)
        End If
      Else
        Call GetDefaultLitePattern("Non-Vinyl SL Non-Remod", SourceGlass, dTypical)
      End If
    ElseIf CallCustomConditionLibrary("IsSingleSliding", window) Or _
           CallCustomConditionLibrary("IsDoubleSliding", window) Or _
           CallCustomConditionLibrary("IsTripleSliding", window) Or _
           CallCustomConditionLibrary("IsQuadSliding", window) Then
      ' Sliding windows use the same table whatever the material.
      Call GetDefaultLitePattern("Non-Vinyl Sliding Window", SourceGlass, dTypical)
    ElseIf CallCustomConditionLibrary("IsCasementBay", window) Then
      ' Casement bays follow the same vinyl, Windquest and non-vinyl choice as the casement
      ' branch, but they have no circle case.
      If blnVinyl Then
        If window.SeriesName = "Windquest Series" Then
          Call GetDefaultLitePattern("Windquest CS/AW", SourceGlass, dTypical)
        Else
          Call GetDefaultLitePattern("Vinyl CS/AW", SourceGlass, dTypical)
        End If
      Else
        Call GetDefaultLitePattern("Non-Vinyl CS/AW", SourceGlass, dTypical)
      End If
    End If

    'Default for colonial paned exterior doors.
    Dim strFSC_Colonial As String = ""
    ' Unlike the K-Door branch above, this also requires the Panel Style question to be visible
    ' before the colonial text is used.
    If CallCustomConditionLibrary("IsExteriorDoor", window) AndAlso strMaterial_Sash = "Fiberglass" Then
      ' When any test fails, strFSC_Colonial stays empty, and GetDefaultLitePattern_Typical1 falls
      ' back to its circle or daylight-size rule.
      Dim questionGroup As QuestionGroup = window.QuestionGroups("Unit")
      If questionGroup IsNot Nothing Then
        Dim question As Question = questionGroup.Questions("Panel Style")
        If question IsNot Nothing AndAlso question.Visible AndAlso question.CurrentAnswer IsNot Nothing AndAlso _
           question.CurrentAnswer.HelpDescription IsNot Nothing AndAlso question.CurrentAnswer.HelpDescription.Contains("COLONIAL") Then
          strFSC_Colonial = question.CurrentAnswer.HelpDescription
        End If
      End If
    End If

    ' "Typical 1" is filled after "Typical", whatever branch ran above.
    Call GetDefaultLitePattern1(strFSC_Colonial, SourceGlass, dTypical)

  End Sub
  ''' <summary>
  ''' Passes the two "Typical" array elements ByRef, so the table writes land directly in the
  ''' dictionary's array. If the key is absent, nothing happens.
  ''' </summary>
  Private Sub GetDefaultLitePattern(ByVal Pattern As String, _
                                    ByVal SourceGlass As Glass, _
                                    ByRef dTypical As Generic.Dictionary(Of String, Integer()))
    If dTypical.ContainsKey("Typical") Then
      Call GetDefaultLitePattern_Typical(Pattern, SourceGlass, dTypical("Typical")(0), dTypical("Typical")(1))
    End If
  End Sub
  ''' <summary>
  ''' Same as GetDefaultLitePattern but for the "Typical 1" entry, using the Typical1 rules.
  ''' </summary>
  Private Sub GetDefaultLitePattern1(ByVal Pattern As String, _
                                     ByVal SourceGlass As Glass, _
                                    ByRef dTypical As Generic.Dictionary(Of String, Integer()))
    If dTypical.ContainsKey("Typical 1") Then
      Call GetDefaultLitePattern_Typical1(Pattern, SourceGlass, dTypical("Typical 1")(0), dTypical("Typical 1")(1))
    End If
  End Sub
  ''' <summary>
  ''' Only branches that assign a count change it; an unknown pattern name, or a case that assigns
  ''' nothing, leaves the incoming base counts untouched. Every size table is a Select Case chain of
  ''' Is &lt;= limits on the rounded size, so the first limit the size does not exceed decides the
  ''' count, and the counts are not always increasing across rows.
  ''' </summary>
  Private Sub GetDefaultLitePattern_Typical(ByVal Pattern As String, _
                                            ByVal SourceGlass As Glass, _
                                            ByRef iStdNumWide As Integer, _
                                            ByRef iStdNumHigh As Integer)
    'Custom
    If Pattern.Contains("COLONIAL") = True Then 'colonial
      'note : Bars 1 inch from frame.
      Dim strColonialDimensions() As String = Split(Pattern, "COLONIAL")
      ' Parsing example: "COLONIAL3W2H" splits into "" and "3W2H", then "3W2H" splits on W into
      ' "3" and "2H", and removing H leaves "2", giving 3 wide and 2 high. With no text after
      ' "COLONIAL", or text that is not numeric, the counts stay unchanged.
      If UBound(strColonialDimensions) > 0 Then
        Dim Second() As String = Split(strColonialDimensions(1), "W")
        If UBound(Second) > 0 Then
          Second(1) = Replace(Second(1), "H", "")
        End If
        ' The parsed value goes through Single into an Integer, so a fractional number is rounded
        ' when stored. Without a "W" only the wide count can be set.
        If IsNumeric(Second(0)) Then iStdNumWide = CType(Second(0), Single)
        If UBound(Second) > 0 AndAlso IsNumeric(Second(1)) Then iStdNumHigh = CType(Second(1), Single)
      End If
    Else
      Select Case Pattern
        Case "3W3H" : iStdNumWide = 3 : iStdNumHigh = 3
        Case "3W1H" : iStdNumWide = 3 : iStdNumHigh = 1
        Case "3W2"
        Case "Non-Vinyl DH/SH"
          ' Example: a glass 30 wide and 50 high is over 16.5 but not over 32.5, giving 3 wide,
          ' and over 36 but not over 65.25, giving 4 high.
          Select Case RoundNearest(SourceGlass.Width, 0.0001)
            Case Is <= 16.5 : iStdNumWide = 2
            Case Is <= 32.5 : iStdNumWide = 3
            Case Is <= 44.5 : iStdNumWide = 4
            Case Is <= 48.5 : iStdNumWide = 6
            Case Is <= 56.5 : iStdNumWide = 7
            Case Is <= 64.5 : iStdNumWide = 8
            Case Is <= 80.5 : iStdNumWide = 9
            Case Is <= 96.5 : iStdNumWide = 10
            Case Else : iStdNumWide = 11
          End Select
          Select Case RoundNearest(SourceGlass.Height, 0.0001)
            Case Is <= 12 : iStdNumHigh = 1
            Case Is <= 32 : iStdNumHigh = 2
            Case Is <= 36 : iStdNumHigh = 3
            Case Is <= 65.25 : iStdNumHigh = 4 'includes 1/4 3-lite patterns
            Case Is <= 73.25 : iStdNumHigh = 6
            Case Else : iStdNumHigh = 7
          End Select
        Case "Vinyl DH/SH"
          ' Example of a non-increasing row: a width of 60 is past 59.4375 (7 wide) and inside
          ' 65.125, so it gets 6 wide.
          Select Case RoundNearest(SourceGlass.Width, 0.0001)
            Case Is <= 19.4375 : iStdNumWide = 2
            Case Is <= 31.4375 : iStdNumWide = 3
            Case Is <= 53.125 : iStdNumWide = 4
            Case Is <= 59.4375 : iStdNumWide = 7
            Case Is <= 65.125 : iStdNumWide = 6
            Case Is <= 67.4375 : iStdNumWide = 8 'more narrow is popular
            Case Is <= 79.4375 : iStdNumWide = 9
            Case Is <= 89.125 : iStdNumWide = 8
            Case Is <= 91.4375 : iStdNumWide = 10
            Case Else : iStdNumWide = 11
          End Select
          Select Case RoundNearest(SourceGlass.Height, 0.0001)
            Case Is <= 13.4375 : iStdNumHigh = 1
            Case Is <= 27.25 : iStdNumHigh = 2
            Case Is <= 30.25 : iStdNumHigh = 3
            Case Is <= 31.4375 : iStdNumHigh = 4
            Case Is <= 33.25 : iStdNumHigh = 3
            Case Is <= 55.4375 : iStdNumHigh = 4
            Case Is <= 67.4375 : iStdNumHigh = 6
            Case Else : iStdNumHigh = 7 '5/4
          End Select
        Case "Non-Vinyl CS/AW"
          ' Non-vinyl casement and awning glass is sized by the glass width and height; above 114
          ' wide the count is 13, and above 109 high it is 10.
          Select Case RoundNearest(SourceGlass.Width, 0.0001)
            Case Is <= 11.25 : iStdNumWide = 1
            Case Is <= 23.25 : iStdNumWide = 2
            Case Is <= 31.25 : iStdNumWide = 3
            Case Is <= 37.25 : iStdNumWide = 4
            Case Is <= 49.25 : iStdNumWide = 5
            Case Is <= 55.25 : iStdNumWide = 6
            Case Is <= 67.25 : iStdNumWide = 7
            Case Is <= 75 : iStdNumWide = 8
            Case Is <= 85 : iStdNumWide = 9
            Case Is <= 94 : iStdNumWide = 10
            Case Is <= 104 : iStdNumWide = 11
            Case Is <= 114 : iStdNumWide = 12
            Case Else : iStdNumWide = 13
          End Select
          Select Case RoundNearest(SourceGlass.Height, 0.0001)
            Case Is <= 11.25 : iStdNumHigh = 1
            Case Is <= 25.25 : iStdNumHigh = 2
            Case Is <= 37.25 : iStdNumHigh = 3
            Case Is <= 49.25 : iStdNumHigh = 4
            Case Is <= 61.25 : iStdNumHigh = 5
            Case Is <= 67.25 : iStdNumHigh = 6
            Case Is <= 73 : iStdNumHigh = 6
            Case Is <= 85 : iStdNumHigh = 7
            Case Is <= 97 : iStdNumHigh = 8
            Case Is <= 109 : iStdNumHigh = 9
            Case Else : iStdNumHigh = 10
          End Select
        Case "Vinyl CS/AW"
          ' Example: a width of 45 passes 42.4375 and stops at 48.4375, giving 4 wide, fewer than
          ' the 5 given to the narrower band before it.
          Select Case RoundNearest(SourceGlass.Width, 0.0001)
            Case Is <= 6.4375 : iStdNumWide = 1
            Case Is <= 18.4375 : iStdNumWide = 2
            Case Is <= 30.4375 : iStdNumWide = 3
            Case Is <= 36.4375 : iStdNumWide = 4
            Case Is <= 42.4375 : iStdNumWide = 5
            Case Is <= 48.4375 : iStdNumWide = 4
            Case Is <= 60.4375 : iStdNumWide = 6
            Case Is <= 66.4375 : iStdNumWide = 7
            Case Else : iStdNumWide = 8
          End Select
          Select Case RoundNearest(SourceGlass.Height, 0.0001)
            Case Is <= 12.4375 : iStdNumHigh = 1
            Case Is <= 24.4375 : iStdNumHigh = 2
            Case Is <= 36.4375 : iStdNumHigh = 3
            Case Is <= 48.4375 : iStdNumHigh = 4
            Case Is <= 60.4375 : iStdNumHigh = 5
            Case Is <= 66.4375 : iStdNumHigh = 6
            Case Else : iStdNumHigh = 7
          End Select

        Case "XD Non-Vinyl"
          Dim bXD_Check As Boolean = False
          Dim blnGlassFound As Boolean
          Dim sngWidth As Single
          Dim sngHeight As Single
          ' XD Non-Vinyl sizes from the sub-unit that holds this glass, not from the glass itself.
          ' Here "window" is the pattern's Window member, since this method has no window
          ' parameter. If the glass is found in no sub-unit, width and height stay 0, which gives
          ' 1 wide and 5 high.
          For Each oTempSDoor As Window In window.SubUnits
            For Each oGlass As Glass In oTempSDoor.glass
              If oGlass Is SourceGlass Then
                blnGlassFound = True
                sngWidth = oTempSDoor.Width
                sngHeight = oTempSDoor.Height
                If oTempSDoor.glass.Count > 1 Then
                  bXD_Check = True
                End If
              End If
            Next
          Next
          ' A sub-unit holding more than one glass gets 0 by 0, which turns the standard pattern
          ' off in GetStandardPatternProperties. Otherwise the width tops out at 3 and the height
          ' runs from 5 to 8.
          If bXD_Check = False Then
            Select Case RoundNearest(sngWidth, 0.0001)
              Case Is <= 18 : iStdNumWide = 1
              Case Is <= 31.875 : iStdNumWide = 2 
              Case Is <= 35.875 : iStdNumWide = 3 
              Case Else : iStdNumWide = 3 
            End Select
            Select Case RoundNearest(sngHeight, 0.0001)
              Case Is <= 84 : iStdNumHigh = 5
              Case Is <= 96 : iStdNumHigh = 6
              Case Is <= 108 : iStdNumHigh = 7
              Case Else: iStdNumHigh = 8
            End Select
            
          Else
            iStdNumWide = 0
            iStdNumHigh = 0
          End If ' check wid and height

        ' Vinyl exterior door glass uses the glass's own size. Example: 40 wide by 70 high passes
        ' 36.25 and stops at 58.125, giving 5 wide and 5 high.
        Case "XD Vinyl"
          Select Case RoundNearest(SourceGlass.Width, 0.0001)
            Case Is <= 12.125 : iStdNumWide = 1
            Case Is <= 24.125 : iStdNumWide = 2
            Case Is <= 36.25 : iStdNumWide = 3
            Case Is <= 58.125 : iStdNumWide = 5
            Case Else : iStdNumWide = 6
          End Select
          Select Case RoundNearest(SourceGlass.Height, 0.0001)
            Case Is <= 12.125 : iStdNumHigh = 1
            Case Is <= 80.125 : iStdNumHigh = 5
            Case Else : iStdNumHigh = 6
          End Select
        ' The stile conditions pick the table: regular stiles first, then wide stiles, and only
        ' when the series is not VistaLuxe Collection. VistaLuxe, and units with neither stile
        ' type, use the combined table below.
        Case "GA"
          Dim bAIR As Boolean = CallCustomConditionLibrary("IsRegularStiles", Window)
          Dim bWSR As Boolean = CallCustomConditionLibrary("IsWideStiles", Window)
          If bAIR And window.SeriesName <> "VistaLuxe Collection" Then
            Select Case RoundNearest(SourceGlass.Width, 0.0001)
              Case Is <= 25.25 : iStdNumWide = 3
              Case Is <= 34.25 : iStdNumWide = 3
              Case Is <= 43.25 : iStdNumWide = 4
              Case Else : iStdNumWide = 5
            End Select
            Select Case RoundNearest(SourceGlass.Height, 0.0001)
              Case Is <= 72.5 : iStdNumHigh = 6
              Case Is <= 75 : iStdNumHigh = 6
              Case Is <= 91 : iStdNumHigh = 7
              Case Else : iStdNumHigh = 8
            End Select

          ElseIf bWSR And window.SeriesName <> "VistaLuxe Collection" Then
            Select Case RoundNearest(SourceGlass.Width, 0.0001)
              Case Is <= 22 : iStdNumWide = 2
              Case Is <= 31 : iStdNumWide = 3
              Case Is <= 40 : iStdNumWide = 4
              Case Else : iStdNumWide = 5
            End Select
            ' The wide-stile height test rounds at 0.00001, a finer step than the other tests in
            ' this method.
            Select Case RoundNearest(SourceGlass.Height, 0.00001)
              Case Is <= 65.96875 : iStdNumHigh = 5
              Case Is <= 68.46875 : iStdNumHigh = 5
              Case Is <= 84.46875 : iStdNumHigh = 6
              Case Else : iStdNumHigh = 7
            End Select
          Else
            ' This combined table merges the regular and wide-stile limits. Example: a width of 33
            ' passes 31 and stops at 34.25, giving 3 wide.
            Select Case RoundNearest(SourceGlass.Width, 0.0001)
              Case Is <= 22 : iStdNumWide = 2 '2x2
              Case Is <= 25.25 : iStdNumWide = 3 '3x3
              Case Is <= 31 : iStdNumWide = 3
              Case Is <= 34.25 : iStdNumWide = 3 '3x3
              Case Is <= 40 : iStdNumWide = 4
              Case Is <= 43.25 : iStdNumWide = 4 '3x4
              Case Else : iStdNumWide = 5
            End Select
            Select Case RoundNearest(SourceGlass.Height, 0.0001)
              Case Is <= 65.96875 : iStdNumHigh = 5
              Case Is <= 68.46875 : iStdNumHigh = 5
              Case Is <= 72.5 : iStdNumHigh = 6
              Case Is <= 75 : iStdNumHigh = 6
              Case Is <= 84.46875 : iStdNumHigh = 6
              Case Is <= 91 : iStdNumHigh = 7
              Case Else : iStdNumHigh = 8
            End Select
          End If
        ' Viewport sliding doors give 2 to 5 wide, and 6 high up to 75.5625 and 7 high above it.
        Case "VP"
          Select Case RoundNearest(SourceGlass.Width, 0.0001)
            Case Is <= 24.75 : iStdNumWide = 2
            Case Is <= 34 : iStdNumWide = 3
            Case Is <= 46 : iStdNumWide = 4
            Case Else : iStdNumWide = 5
          End Select
          Select Case RoundNearest(SourceGlass.Height, 0.0001)
            Case Is <= 75.5625 : iStdNumHigh = 6
            Case Else : iStdNumHigh = 7
          End Select

        ' Vinyl sliding doors: example, 50 wide passes 43.625 and stops at 65.125, giving 6 wide,
        ' and 80 high gives 6 high.
        Case "SP Vinyl"
          Select Case RoundNearest(SourceGlass.Width, 0.0001)
            Case Is <= 25.625 : iStdNumWide = 2
            Case Is <= 34.625 : iStdNumWide = 3
            Case Is <= 43.625 : iStdNumWide = 4
            Case Is <= 65.125 : iStdNumWide = 6
            Case Else : iStdNumWide = 7
          End Select
          Select Case RoundNearest(SourceGlass.Height, 0.0001)
            Case Is <= 76.25 : iStdNumHigh = 5
            Case Is <= 89.25 : iStdNumHigh = 6
            Case Else : iStdNumHigh = 7
          End Select

        ' Non-remod sliders, also used for non-vinyl triple and picture sliders, give 2 to 5
        ' across and 2 to 5 high.
        Case "Non-Vinyl SL Non-Remod"
          Select Case RoundNearest(SourceGlass.Width, 0.0001)
            Case Is <= 24 : iStdNumWide = 2
            Case Is <= 32 : iStdNumWide = 3
            Case Is <= 48 : iStdNumWide = 4
            Case Else : iStdNumWide = 5
          End Select

          Select Case RoundNearest(SourceGlass.Height, 0.0001)
            Case Is <= 24 : iStdNumHigh = 2
            Case Is <= 40.625 : iStdNumHigh = 3
            Case Is <= 52.625 : iStdNumHigh = 4
            Case Else : iStdNumHigh = 5
          End Select

        ' Remod sliders allow 1 wide below 8.5 and start at 2 high up to 16.625.
        Case "Non-Vinyl SL Remod"
          Select Case RoundNearest(SourceGlass.Width, 0.0001)
            Case Is <= 8.5 : iStdNumWide = 1
            Case Is <= 20.5 : iStdNumWide = 2
            Case Is <= 32.5 : iStdNumWide = 3
            Case Is <= 47.5 : iStdNumWide = 4
            Case Else : iStdNumWide = 5
          End Select
          Select Case RoundNearest(SourceGlass.Height, 0.0001)
            Case Is <= 16.625 : iStdNumHigh = 2
            Case Is <= 40.625 : iStdNumHigh = 3
            Case Is <= 52.625 : iStdNumHigh = 4
            Case Else : iStdNumHigh = 5
          End Select

        Case "Vinyl SL"
          ' Widths are rounded at 0.000001 so that limits like 12.328125 compare exactly. The
          ' 47.328125 and 47.46875 rows both give 4, and every height above 49.4375 gives 5.
          Select Case RoundNearest(SourceGlass.Width, 0.000001)
            Case Is <= 12.328125 : iStdNumWide = 1
            Case Is <= 27.328125 : iStdNumWide = 2
            Case Is <= 33.328125 : iStdNumWide = 3
            Case Is <= 47.328125 : iStdNumWide = 4
            Case Is <= 47.46875 : iStdNumWide = 4
            Case Else : iStdNumWide = 5
          End Select
          Select Case RoundNearest(SourceGlass.Height, 0.0001)
            Case Is <= 19.4375 : iStdNumHigh = 2
            Case Is <= 31.4375 : iStdNumHigh = 3
            Case Is <= 49.4375 : iStdNumHigh = 4
            Case Is <= 55.4375 : iStdNumHigh = 5
            Case Else : iStdNumHigh = 5
            ' DO NOT update this default without updating the transoms default below as well
          End Select

        ' Magnum example: 45 wide by 60 high passes 41.5625 and 51.5625, giving 5 wide and 5 high.
        Case "Magnum"
          Select Case RoundNearest(SourceGlass.Width, 0.0001)
            Case Is <= 33.5625 : iStdNumWide = 3
            Case Is <= 41.5625 : iStdNumWide = 4
            Case Is <= 49.5625 : iStdNumWide = 5
            Case Else : iStdNumWide = 6
          End Select
          Select Case RoundNearest(SourceGlass.Height, 0.0001)
            Case Is <= 39.5625 : iStdNumHigh = 3
            Case Is <= 51.5625 : iStdNumHigh = 4
            Case Is <= 71.5625 : iStdNumHigh = 5
            Case Else : iStdNumHigh = 6
          End Select

        ' Klear-Vue caps the width at 4, and the height gives 5 up to 75.25 and 6 above it.
        Case "Klear-Vue"
          Select Case RoundNearest(SourceGlass.Width, 0.0001)
            Case Is <= 25.625 : iStdNumWide = 2
            Case Is <= 31.625 : iStdNumWide = 3
            Case Is <= 43.625 : iStdNumWide = 4
            Case Else : iStdNumWide = 4
          End Select
          Select Case RoundNearest(SourceGlass.Height, 0.0001)
            Case Is <= 75.25 : iStdNumHigh = 5
            Case Else : iStdNumHigh = 6
          End Select

        ' Door transoms always get 1 high. The width rows only change the count at 28.375, 36.25,
        ' 58.125 and 70.125, giving 2, 3, 4, 6 or 8 wide.
        Case "Vinyl SPT/XDT"
          Select Case RoundNearest(SourceGlass.Width, 0.0001)
            Case Is <= 18.125 : iStdNumWide = 2     '9,0
            Case Is <= 21.4375 : iStdNumWide = 2     '10.5,0
            Case Is <= 24.125 : iStdNumWide = 2     '12,0
            Case Is <= 28.375 : iStdNumWide = 2     '14.5,0
            Case Is <= 29.375 : iStdNumWide = 3      '15,0
            Case Is <= 32.25 : iStdNumWide = 3      '18,0
            Case Is <= 34.375 : iStdNumWide = 3      '21,0
            Case Is <= 36.25 : iStdNumWide = 3      '24,0
            Case Is <= 58.125 : iStdNumWide = 4     '30,0
            Case Is <= 70.125 : iStdNumWide = 6     '36,0
            Case Else : iStdNumWide = 8             '42 and higher range
          End Select
          iStdNumHigh = 1

        Case "Craftsman Non-Sidelite"
          Dim strPanelStyle As String
          ' Craftsman counts come from the Panel Style backend value rather than the glass size,
          ' again read through the pattern's Window member.
          strPanelStyle = GetQuestionCurrentBackEndValue(Window, "Unit", "Panel Style", True, "")

          Dim blnCraftsman_Check As Boolean = False
          Dim blnGlassFound As Boolean

          ' As in the XD cases, only the sub-unit holding this glass is checked for having more
          ' than one glass.
          For Each oTempSDoor As Window In window.SubUnits
            For Each oGlass As Glass In oTempSDoor.glass
              If oGlass Is SourceGlass Then
                blnGlassFound = True
                If oTempSDoor.glass.Count > 1 Then
                  blnCraftsman_Check = True
                End If
              End If
            Next
          Next
          If blnCraftsman_Check = False Then

            ' Only the listed panel styles set counts, always 3 wide; an unlisted style leaves the
            ' base counts in place.
            Select Case strPanelStyle
              Case "PA 4661" : iStdNumWide = 3 : iStdNumHigh = 2
              Case "PA 4662" : iStdNumWide = 3 : iStdNumHigh = 2
              Case "PA 4982" : iStdNumWide = 3 : iStdNumHigh = 3
              Case "PL 4082" : iStdNumWide = 3 : iStdNumHigh = 4
              Case "PR 4661" : iStdNumWide = 3 : iStdNumHigh = 2
              Case "PR 4662" : iStdNumWide = 3 : iStdNumHigh = 2
              Case "PR 4982" : iStdNumWide = 3 : iStdNumHigh = 3
              Case "Full Lite" : iStdNumWide = 3 : iStdNumHigh = 5
            End Select
          Else
            iStdNumWide = 0
            iStdNumHigh = 0
          End If
        Case "XD Non-Vinyl Raised Panel"

          Dim bXD_Check As Boolean = False
          Dim blnGlassFound As Boolean
          Dim sngWidth As Single

          ' Raised-panel XD doors use the holding sub-unit's width only. A multi-glass sub-unit
          ' gives 0 by 0.
          For Each oTempSDoor As Window In window.SubUnits
            For Each oGlass As Glass In oTempSDoor.glass
              If oGlass Is SourceGlass Then
                blnGlassFound = True
                sngWidth = oTempSDoor.Width
                If oTempSDoor.glass.Count > 1 Then
                  bXD_Check = True
                End If
              End If
            Next
          Next
          If bXD_Check = False Then
            Select Case RoundNearest(sngWidth, 0.0001)
              Case Is <= 18 : iStdNumWide = 1
              Case Is <= 31.875 : iStdNumWide = 2 
              Case Is <= 35.875 : iStdNumWide = 3 
              Case Else : iStdNumWide = 4 
            End Select
            
            ' The height here is fixed at 3 whatever the door height.
            iStdNumHigh = 3 
            
          Else
            iStdNumWide = 0
            iStdNumHigh = 0
          End If ' check wid and height

        ' The non-8" extruded panel uses the same width rows as the other XD tables, with 4 high
        ' up to a sub-unit height of 84 and 5 high above it.
        Case "XD Extruded Raised Panel - Non-8 inch"
          
          Dim bXD_Check As Boolean = False
          Dim blnGlassFound As Boolean
          Dim sngWidth As Single
          Dim sngHeight As Single

          For Each oTempSDoor As Window In window.SubUnits
            For Each oGlass As Glass In oTempSDoor.glass
              If oGlass Is SourceGlass Then
                blnGlassFound = True
                sngWidth = oTempSDoor.Width
                sngHeight = oTempSDoor.Height
                If oTempSDoor.glass.Count > 1 Then
                  bXD_Check = True
                End If
              End If
            Next
          Next
          If bXD_Check = False Then
            Select Case RoundNearest(sngWidth, 0.0001)
              Case Is <= 18 : iStdNumWide = 1
              Case Is <= 31.875 : iStdNumWide = 2 
              Case Is <= 35.875 : iStdNumWide = 3 
              Case Else : iStdNumWide = 4 
            End Select
            Select Case RoundNearest(sngHeight, 0.0001)
              Case Is <= 84 : iStdNumHigh = 4
              Case Else: iStdNumHigh = 5
            End Select
            
          Else
            iStdNumWide = 0
            iStdNumHigh = 0
          End If ' check wid and height

        ' The 8" cross-rail version gives one light fewer in height than the non-8" one: 3 high up
        ' to 84 and 4 high above.
        Case "XD Extruded Raised Panel - 8 inch"

          Dim bXD_Check As Boolean = False
          Dim blnGlassFound As Boolean
          Dim sngWidth As Single
          Dim sngHeight As Single

          For Each oTempSDoor As Window In window.SubUnits
            For Each oGlass As Glass In oTempSDoor.glass
              If oGlass Is SourceGlass Then
                blnGlassFound = True
                sngWidth = oTempSDoor.Width
                sngHeight = oTempSDoor.Height
                If oTempSDoor.glass.Count > 1 Then
                  bXD_Check = True
                End If
              End If
            Next
          Next
          If bXD_Check = False Then
            Select Case RoundNearest(sngWidth, 0.0001)
              Case Is <= 18 : iStdNumWide = 1
              Case Is <= 31.875 : iStdNumWide = 2 
              Case Is <= 35.875 : iStdNumWide = 3 
              Case Else : iStdNumWide = 4 
            End Select
            Select Case RoundNearest(sngHeight, 0.0001)
              Case Is <= 84 : iStdNumHigh = 3
              Case Else: iStdNumHigh = 4
            End Select
            
          Else
            iStdNumWide = 0
            iStdNumHigh = 0
          End If ' check wid and height


        ' Windquest casement and awning: example, 40 wide by 40 high passes 36.375 in both
        ' directions, giving 5 wide and 4 high.
        Case "Windquest CS/AW"
          Select Case RoundNearest(SourceGlass.Width, 0.0001)
            Case Is <= 18.375 : iStdNumWide = 2
            Case Is <= 30.375 : iStdNumWide = 3
            Case Is <= 36.375 : iStdNumWide = 4
            Case Is <= 48.375 : iStdNumWide = 5
            Case Is <= 60.375 : iStdNumWide = 6
            Case Else : iStdNumWide = 7
          End Select
          Select Case RoundNearest(SourceGlass.Height, 0.0001)
            Case Is <= 12.375 : iStdNumHigh = 1
            Case Is <= 24.375 : iStdNumHigh = 2
            Case Is <= 36.375 : iStdNumHigh = 3
            Case Is <= 48.375 : iStdNumHigh = 4
            Case Is <= 60.375 : iStdNumHigh = 5
            Case Else : iStdNumHigh = 6
          End Select

        ' The Windquest hung table caps at 5 wide and 4 high.
        Case "Windquest SH/DH"
          Select Case RoundNearest(SourceGlass.Width, 0.0001)
            Case Is <= 19.625 : iStdNumWide = 2
            Case Is <= 31.625 : iStdNumWide = 3
            Case Is <= 47.625 : iStdNumWide = 4
            Case Else : iStdNumWide = 5
          End Select
          Select Case RoundNearest(SourceGlass.Height, 0.0001)
            Case Is <= 27.375 : iStdNumHigh = 2
            Case Is <= 45.375 : iStdNumHigh = 3
            Case Else : iStdNumHigh = 4
          End Select

        ' The Windquest door transom table also sets the height, unlike the vinyl transom table,
        ' which is fixed at 1 high.
        Case "Windquest Sliding Door Transom"
          Select Case RoundNearest(SourceGlass.Width, 0.0001)
            Case Is <= 24.375 : iStdNumWide = 2     '12,0
            Case Is <= 30.375 : iStdNumWide = 3      '18,0
            Case Is <= 54.375 : iStdNumWide = 4     '24,0
            Case Is <= 72.375 : iStdNumWide = 6     '36,0
            Case Else : iStdNumWide = 8             '48 and higher range
          End Select
          Select Case RoundNearest(SourceGlass.Height, 0.0001)
            Case Is <= 12.375 : iStdNumHigh = 1     '16
            Case Is <= 24.375 : iStdNumHigh = 2     '24
            Case Is <= 36.375 : iStdNumHigh = 3     '30
            Case Is <= 48.375 : iStdNumHigh = 4     '43
            Case Is <= 75.5 : iStdNumHigh = 5      '65
            Case Else : iStdNumHigh = 6             '70 and higher range
          End Select

        ' Windquest sliders cap at 4 wide and 5 high.
        Case "Windquest SL"
          Select Case RoundNearest(SourceGlass.Width, 0.0001)
            Case Is <= 27.25 : iStdNumWide = 2
            Case Is <= 33.25 : iStdNumWide = 3
            Case Else : iStdNumWide = 4
          End Select
          Select Case RoundNearest(SourceGlass.Height, 0.0001)
            Case Is <= 19.625 : iStdNumHigh = 2
            Case Is <= 31.625 : iStdNumHigh = 3
            Case Is <= 46.625 : iStdNumHigh = 4
            Case Else : iStdNumHigh = 5
          End Select

        ' Windquest hung units used for studio and transom types: there is no 3-high row, so
        ' heights over 24.375 and up to 54.375 give 4.
        Case "Windquest DHS"

          Select Case RoundNearest(SourceGlass.Width, 0.0001)
            Case Is <= 18.375 : iStdNumWide = 2
            Case Is <= 24.375 : iStdNumWide = 3
            Case Is <= 30.375 : iStdNumWide = 3
            Case Is <= 36.375 : iStdNumWide = 4
            Case Is <= 43.125 : iStdNumWide = 5
            Case Is <= 59.125 : iStdNumWide = 6
            Case Is <= 67.125 : iStdNumWide = 7
            Case Is <= 79.375 : iStdNumWide = 8
            Case Else : iStdNumWide = 9

          End Select
          ' Example: a height of 30 passes 24.375 and stops at 54.375, giving 4 high.
          Select Case RoundNearest(SourceGlass.Height, 0.0001)
            Case Is <= 12.375 : iStdNumHigh = 1
            Case Is <= 24.375 : iStdNumHigh = 2
            Case Is <= 54.375 : iStdNumHigh = 4
            Case Else : iStdNumHigh = 6
          End Select

        ' Craftsman sidelites are always 1 wide, with the height taken from the PAS panel style
        ' codes or Full Lite. A multi-glass sub-unit gives 0 by 0.
        Case "Craftsman Sidelite"
          Dim strPanelStyle As String
          strPanelStyle = GetQuestionCurrentBackEndValue(Window, "Unit", "Panel Style", True, "")

          Dim blnCraftsman_Check As Boolean = False
          Dim blnGlassFound As Boolean

          For Each oTempSDoor As Window In window.SubUnits
            For Each oGlass As Glass In oTempSDoor.glass
              If oGlass Is SourceGlass Then
                blnGlassFound = True
                If oTempSDoor.glass.Count > 1 Then
                  blnCraftsman_Check = True
                End If
              End If
            Next
          Next

          If blnCraftsman_Check = False Then
            ' A panel style not in this list leaves the base counts in place.
            Select Case strPanelStyle
              Case "PAS 4661" : iStdNumWide = 1 : iStdNumHigh = 2
              Case "PAS 4662" : iStdNumWide = 1 : iStdNumHigh = 2
              Case "PAS 4982" : iStdNumWide = 1 : iStdNumHigh = 3
              Case "Full Lite" : iStdNumWide = 1 : iStdNumHigh = 5
            End Select

          Else
            iStdNumWide = 0
            iStdNumHigh = 0
          End If

        ' K-Door Std has no Case Else, so widths over 27.3125 keep the incoming wide count. Up to
        ' 13.875 the count is 1, and from there to 27.3125 it is 3.
        Case "K-Door Std"
          Select Case RoundNearest(SourceGlass.Width, 0.0001)
            Case Is <= 7 : iStdNumWide = 1 'Top 1L
            Case Is <= 8 : iStdNumWide = 1 'Top 1L
            Case Is <= 11.875 : iStdNumWide = 1 'Top 1L
            Case Is <= 13.875 : iStdNumWide = 1 'Top 1L
            Case Is <= 20 : iStdNumWide = 3 'Top 3L
            Case Is <= 21.3125 : iStdNumWide = 3 'Top 3L
            Case Is <= 22 : iStdNumWide = 3 'Top 3L
            Case Is <= 22.3125 : iStdNumWide = 3 'Top 3L
            Case Is <= 26 : iStdNumWide = 3 'Top 3L
            Case Is <= 27.3125 : iStdNumWide = 3 'Top 3L
          End Select
          ' Heights over 95.3125 keep the incoming high count, because the last row assigns
          ' nothing.
          Select Case RoundNearest(SourceGlass.Height, 0.0001)
            Case Is <= 15.25 : iStdNumHigh = 1 'Top 1W
            Case Is <= 16 : iStdNumHigh = 2 'Top 2W
            Case Is <= 36 : iStdNumHigh = 3 'Top 3W
            Case Is <= 48 : iStdNumHigh = 4 'Top 4W
            Case Is <= 64 : iStdNumHigh = 5 'Top 5W
            Case Is <= 79.3125 : iStdNumHigh = 5 'Top 5W
            Case Is <= 79.4375 : iStdNumHigh = 5 'Top 5W
            Case Is <= 80 : iStdNumHigh = 6 'Top 6W
            Case Is <= 95.3125 : iStdNumHigh = 6 'Top 6W
            Case Is <= 95.4375 '"Top 7W" No Default
          End Select
        Case "KVW Oversized SH Reverse Cottage"
          Select Case RoundNearest(SourceGlass.Width, 0.0001)
            Case Is <= 19.4375 : iStdNumWide = 2
            Case Is <= 31.4375 : iStdNumWide = 3
            Case Is <= 43.4375 : iStdNumWide = 4
            Case Else : iStdNumWide = 4
          End Select
          Select Case RoundNearest(SourceGlass.Height, 0.0001)
            Case Is <= 30.1875 : iStdNumHigh = 2
            Case Else : iStdNumHigh = 4

          End Select

        Case Else
          'Do Nothing
      End Select
    End If
  End Sub
  ''' <summary>
  ''' Fills "Typical 1". Colonial text is parsed the same way as for "Typical". Circular glass gets
  ''' 3 by 3. Any other glass gets counts from its daylight-opening size.
  ''' </summary>
  Private Sub GetDefaultLitePattern_Typical1(ByVal Pattern As String, _
                                           ByVal SourceGlass As Glass, _
                                           ByRef iStdNumWide As Integer, _
                                           ByRef iStdNumHigh As Integer)
    If Pattern.Contains("COLONIAL") Then 'colonial
      'note : Bars 1 inch from frame.
      Dim strColonialDimensions() As String = Split(Pattern, "COLONIAL")
      If UBound(strColonialDimensions) > 0 Then
        Dim Second() As String = Split(strColonialDimensions(1), "W")
        If UBound(Second) > 0 Then
          Second(1) = Replace(Second(1), "H", "")
        End If
        If IsNumeric(Second(0)) Then iStdNumWide = CType(Second(0), Single)
        If UBound(Second) > 0 AndAlso IsNumeric(Second(1)) Then iStdNumHigh = CType(Second(1), Single)
      End If
    ElseIf SourceGlass.GlassShape = WindowTypes.Circle Then
      iStdNumWide = 3
      iStdNumHigh = 3
    Else
      ' Lengths are set with a check against a literal.  We rounding flaws will be avoided
      ' we round to a multiple of 1/8 before comparing, see Windquest DH/DHS for an example of how this is done
      Dim iHigh As Single = RoundNearest(SourceGlass.DOWidth, 0.0000125)    'measure 1
      ' iHigh holds the daylight width and iWide holds the daylight height. The width is divided
      ' by 12 to give the across count and the height by 15 to give the high count.
      Dim iWide As Single = RoundNearest(SourceGlass.DOHeight, 0.0000125)    'measure 1
      Dim fltX As Single
      Dim fltY As Single
      Dim fltMultiple As Single = 12
      Dim fltMultipleY As Single = 15
      fltX = (iHigh / fltMultiple)
      fltY = (iWide / fltMultipleY)

      ' The Single quotients are rounded into the Integer counts. Example: a daylight opening 40
      ' wide by 50 high gives 3.33 and 3.33, so 3 wide and 3 high.
      iStdNumWide = fltX
      iStdNumHigh = fltY
      ' A very small opening can round to 0; it is raised to 1. For example, 5 / 12 is about 0.42,
      ' which rounds to 0 and becomes 1.
      If iStdNumWide = 0 Then iStdNumWide = 1
      If iStdNumHigh = 0 Then iStdNumHigh = 1
      ' A 1-by-1 result is split in the longer direction. Example: 14 by 22 gives fltX 1.17 and
      ' fltY 1.47; both round to 1, and since fltY is larger the high count becomes 2, giving 1
      ' wide by 2 high.
      If iStdNumWide = 1 And iStdNumHigh = 1 Then
        If fltY > fltX Then 'this assumes that iWide > iHigh like a tall picture lite will have in most situations
          iStdNumHigh = 2
        Else 'we don't usually have 3 wide, 1 high grille patterns.
          iStdNumWide = 2
        End If
      End If
    End If

  End Sub
  

  Private Function IsDH3W3H(ByVal SourceWindow As AWindow) As Boolean
    'This Handles the DH 3W3H pattern; this pattern is controlled on the glass sub-dimensions
    Dim strOpeningMode As String = ""
    Dim strMaterial As String = ""

    Select Case strOpeningMode
      Case "24", "28", "32", "36"
        Select Case strMaterial
          Case "40", "42"
            Return True
        End Select
    End Select
    Return False
  End Function

#End Region

  Private Function IsReverseCottage(ByVal SourceWindow As AWindow) As Boolean
    'sash split has coltype 12500 is grid
    'NOTE - tp will not have any sash split questions until we kill grid 220
    Dim oDim1 As Dimension = SourceWindow.Dimensions("Sash Split")
    Dim oDim2 As Dimension = SourceWindow.Dimensions("Custom Sash Split")
    If Not oDim1 Is Nothing AndAlso Not oDim2 Is Nothing AndAlso Not oDim1.CurrentAnswer Is Nothing Then
      If oDim1.CurrentAnswer.BackendName.Contains("Custom") And oDim2.Value < 50 Then
        Return True
      End If
    End If
    Return False
  End Function


End Class
