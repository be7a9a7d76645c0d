' Decides which hardware and accessory questions for a window are shown, and which of their
' answers are offered. Each filter returns early when its question is Nothing, reads product flags
' from the CC_ helpers and current answers from other question groups through
' CSSharedFunctions.GetQuestionCurrentBackEndValue, and then shows the question or individual
' answers. Every filter ends with ValidateCurrentQuestion. Three of them first pass a list of
' conflicting answer names to CSSharedFunctions.ValidateInternalAnswers. Apart from the top-sash
' filter, questions are only ever made visible here, so a question that no rule matches keeps the
' visibility it arrived with.
Option Explicit On
Imports System.Math
Imports System.Collections
Partial Public Class WindowQuestionFiltering_Hardware_Accessories

    Inherits VSAPKLibrary

#Region "Filtering Methods"

    ''' <summary>
    ''' Acts only when CC_IsUserOnDevServer is true; otherwise it leaves visibility and answers as
    ''' they were and only validates. On the dev server the question is shown with every answer
    ''' hidden, and then each matching rule shows "Yes" again. The rules are OR-ed, so a single
    ''' match is enough.
    ''' </summary>
    Private Sub Filter_FrictionStayQuestion(ByVal Sourcewindow As WeltaRia.Window, ByRef FrictionStay As Question)
        If FrictionStay Is Nothing Then Return
        Dim ConflictsItems As New Generic.List(Of String)
        Dim bIsCasement As Boolean
        Dim bIsFrenchCasement As Boolean
        Dim bIsVivante As Boolean
        Dim bIsDevServer As Boolean

        bIsVivante = CC_IsVivante(Sourcewindow)
        bIsCasement = CC_IsCasement(Sourcewindow)
        bIsFrenchCasement = CC_IsFrenchCasement(Sourcewindow) 'PK995
        bIsDevServer = CC_IsUserOnDevServer(Sourcewindow)

        Dim strPerformance As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(Sourcewindow, "Performance", "Performance")
        Dim strUnitType As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(Sourcewindow, "Unit", "Unit Type")
        Dim strWindowHandleLocation As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(Sourcewindow, "Hardware-Accessories", "Window Handle Location")
        If bIsDevServer Then
            FrictionStay.Visible = True
            FrictionStay.HideAllAnswers()
            ' Between them, this block's Else and the Else of the "High Velocity Hurricane Zone"
            ' block below cover every performance value, so any casement always has "No" shown.
            ' Only "Yes" depends on size and handle location.
            If bIsCasement Then
                If strPerformance = "High Velocity Hurricane Zone - Not Rated" Or
                   strPerformance = "Standard Performance" Then
                    ' Example: a Standard Performance casement 40 wide with a Centered handle
                    ' fails the 14.5 limit but passes 40 <= 59.453, so "Yes" is shown. With a Low
                    ' handle it would pass 40 <= 49.63 instead.
                    If Sourcewindow.Width <= 14.5 Then
                        FrictionStay.Answers.SetVisible(True, "Yes")
                    End If
                    If Sourcewindow.Width <= 59.453 And strWindowHandleLocation = "Centered" Then
                        FrictionStay.Answers.SetVisible(True, "Yes")
                    End If
                    ' The doubled quote is VB's escape for a literal inch mark. The comparison is
                    ' exact, so this text must match the stored handle-location answer character
                    ' for character.
                    If Sourcewindow.Width <= 59.551 And strWindowHandleLocation = "Medium - 28 5/16"" From Bottom of Sash" Then
                        FrictionStay.Answers.SetVisible(True, "Yes")
                    End If
                    If Sourcewindow.Width <= 49.63 And strWindowHandleLocation = "Low - 18 1/2"" From Bottom of Sash" Then
                        FrictionStay.Answers.SetVisible(True, "Yes")
                    End If
                Else
                    FrictionStay.Answers.SetVisible(True, "No")
                End If
            End If
            If bIsCasement Then 'PK995
                ' Hurricane-rated casements use minimum widths and maximum heights instead of
                ' maximum widths. Example: width 30 and height 40 pass 30 >= 21.156 and 40 <=
                ' 43.8125, so "Yes" is shown. At height 50 that rule fails, and the
                ' handle-location rules need a width of at least 49.63.
                If strPerformance = "High Velocity Hurricane Zone" Then
                    If Sourcewindow.Width >= 21.156 And Sourcewindow.Height <= 43.8125 Then
                        FrictionStay.Answers.SetVisible(True, "Yes")
                    End If
                    If Sourcewindow.Width >= 59.453 And Sourcewindow.Height <= 84 And strWindowHandleLocation = "Centered" Then
                        FrictionStay.Answers.SetVisible(True, "Yes")
                    End If
                    If Sourcewindow.Width >= 59.551 And Sourcewindow.Height <= 84 And strWindowHandleLocation = "Medium - 28 5/16"" From Bottom of Sash" Then
                        FrictionStay.Answers.SetVisible(True, "Yes")
                    End If
                    If Sourcewindow.Width >= 49.63 And Sourcewindow.Height <= 84 And strWindowHandleLocation = "Low - 18 1/2"" From Bottom of Sash" Then
                        FrictionStay.Answers.SetVisible(True, "Yes")
                    End If
                Else
                    FrictionStay.Answers.SetVisible(True, "No")
                End If
            End If
            ' This block follows the casement rules, except that its first rule requires a width
            ' of at least 38.312 rather than at most 14.5. Its Else, together with the Else of the
            ' next block, always shows "No" for a French casement.
            If bIsFrenchCasement Then
                If strPerformance = "High Velocity Hurricane Zone - Not Rated" Or
                   strPerformance = "Standard Performance" Then
                    If Sourcewindow.Width >= 38.312 Then
                        FrictionStay.Answers.SetVisible(True, "Yes")
                    End If
                    If Sourcewindow.Width <= 59.453 And strWindowHandleLocation = "Centered" Then
                        FrictionStay.Answers.SetVisible(True, "Yes")
                    End If
                    If Sourcewindow.Width <= 59.551 And strWindowHandleLocation = "Medium - 28 5/16"" From Bottom of Sash" Then
                        FrictionStay.Answers.SetVisible(True, "Yes")
                    End If
                    If Sourcewindow.Width <= 49.63 And strWindowHandleLocation = "Low - 18 1/2"" From Bottom of Sash" Then
                        FrictionStay.Answers.SetVisible(True, "Yes")
                    End If
                Else
                    FrictionStay.Answers.SetVisible(True, "No")
                End If
            End If
            If bIsFrenchCasement Then 'PK995
                If strPerformance = "High Velocity Hurricane Zone" Then
                    ' For hurricane-rated French casements the height ceiling of the size-only
                    ' rule is 72.024 rather than 43.8125.
                    If Sourcewindow.Width >= 38.312 And Sourcewindow.Height <= 72.024 Then
                        FrictionStay.Answers.SetVisible(True, "Yes")
                    End If
                    If Sourcewindow.Width >= 59.453 And Sourcewindow.Height <= 84 And strWindowHandleLocation = "Centered" Then
                        FrictionStay.Answers.SetVisible(True, "Yes")
                    End If
                    If Sourcewindow.Width >= 59.551 And Sourcewindow.Height <= 84 And strWindowHandleLocation = "Medium - 28 5/16"" From Bottom of Sash" Then
                        FrictionStay.Answers.SetVisible(True, "Yes")
                    End If
                    If Sourcewindow.Width >= 49.63 And Sourcewindow.Height <= 84 And strWindowHandleLocation = "Low - 18 1/2"" From Bottom of Sash" Then
                        FrictionStay.Answers.SetVisible(True, "Yes")
                    End If
                Else
                    FrictionStay.Answers.SetVisible(True, "No")
                End If
            End If
        End If
        ' ConflictsItems is never filled in this method, so no conflicting answer names reach
        ' ValidateInternalAnswers from here.
        CSSharedFunctions.ValidateInternalAnswers(Sourcewindow, FrictionStay, ConflictsItems)
        ValidateCurrentQuestion(FrictionStay)
    End Sub

    ''' <summary>
    ''' Shows the question for vinyl double-hung or double-hung bay units. It then hides it again
    ''' for Forgent Glastra/Wood models and for corner sections, so the hiding checks take priority.
    ''' </summary>
    Private Sub Filter_TopSashHandleQuestion(ByVal SourceWindow As WeltaRia.Window, ByRef TopSashHandle As Question)
        If TopSashHandle Is Nothing Then Return
        Dim bIsVinyl As Boolean
        Dim bIsDoubleHung As Boolean
        Dim bIsDoubleHungBay As Boolean
        Dim bIsForgent As Boolean
        Dim bIsCornerSection As Boolean

        bIsVinyl = CC_IsVinyl(SourceWindow)
        bIsForgent = CC_IsForgent(SourceWindow)
        bIsDoubleHung = CC_IsDoubleHung(SourceWindow)
        bIsDoubleHungBay = CC_IsDoubleHungBay(SourceWindow)
        bIsCornerSection = CC_IsCornerSection(SourceWindow)
        Dim strLevel1 As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Unit Type")
        Dim strLevel2 As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Model")
        Dim strLevel3 As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Sub Unit Type")
        If bIsVinyl And (bIsDoubleHung Or bIsDoubleHungBay) Then
            ' VB's And binds tighter than Or, so this reads as Complete Unit, or Mull Kit, or
            ' (Sash Only with Sub Unit Type Top or All). The sub-unit test applies only to Sash
            ' Only.
            If strLevel1 = "Complete Unit" Or
                strLevel1 = "Mull Kit" Or
                strLevel1 = "Sash Only" And (strLevel3 = "Top" Or strLevel3 = "All") Then
                TopSashHandle.Visible = True
            End If
        End If
        ' These run after the show rule and override it. A Forgent window whose Model text
        ' contains "Glastra/Wood", or any corner section, hides the question even if it was just
        ' shown.
        If bIsForgent And strLevel2.Contains("Glastra/Wood") Then TopSashHandle.Visible = False
        If bIsCornerSection Then TopSashHandle.Visible = False
        ValidateCurrentQuestion(TopSashHandle)
    End Sub

    ''' <summary>
    ''' Shows the question only for Latitude single-hung or single-slider units that are not single
    ''' glazed, when ordered as a complete unit, mull kit or frame only.
    ''' </summary>
    Private Sub Filter_PassThruQuestion(ByVal SourceWindow As WeltaRia.Window, ByRef PassThru As Question)
        If PassThru Is Nothing Then Return
        Dim bIsLatitude As Boolean
        Dim bIsSingleHung As Boolean
        Dim bIsSingleSlider As Boolean
        bIsLatitude = CC_IsLatitude(SourceWindow)
        bIsSingleHung = CC_IsSingleHung(SourceWindow)
        bIsSingleSlider = CC_IsSingleSlider(SourceWindow)
        Dim strLevel1 As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Unit Type")
        Dim strGlass As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Glass", "Glass")
        If bIsLatitude And ((bIsSingleHung Or bIsSingleSlider) And strGlass <> "Single Glazed") Then
            If strLevel1 = "Complete Unit" Or
                strLevel1 = "Mull Kit" Or
                strLevel1 = "Frame Only" Then
                PassThru.Visible = True
            End If
        End If
        ValidateCurrentQuestion(PassThru)
    End Sub
    ''' <summary>
    ''' Shows the question for vinyl sliding doors that have any Door Hardware answer. For vinyl
    ''' units whose frame ships with panels loose, it also hides the "No" answer.
    ''' </summary>
    Private Sub Filter_HandleShippedLoose(ByVal SourceWindow As WeltaRia.Window, ByRef HandleShippedLoose As Question)
        If HandleShippedLoose Is Nothing Then Return
        Dim ConflictsItems As New Generic.List(Of String)
        Dim bIsSlidingDoor As Boolean
        Dim bIsVinyl As Boolean
        Dim bIsAuthComponentBackOrder As Boolean
        bIsSlidingDoor = CC_IsSlidingDoor(SourceWindow)
        bIsVinyl = CC_IsVinyl(SourceWindow)
        bIsAuthComponentBackOrder = CC_IsAuthComponentBackOrder(SourceWindow)
        Dim strUnitType As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Unit Type")
        Dim strSubUnitType As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Sub Unit Type")
        Dim strFrameAssembly As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Frame Assembly")
        Dim strDoorHardware As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Hardware-Accessories", "Door Hardware")
        If bIsSlidingDoor And bIsVinyl And strDoorHardware <> "" Then
            ' Because And binds tighter than Or, Sub Unit Type "All" is required only for Sash
            ' Only. Complete Unit and Mull Kit qualify on their own.
            If strUnitType = "Complete Unit" Or
                strUnitType = "Mull Kit" Or
                strUnitType = "Sash Only" And strSubUnitType = "All" Then
                HandleShippedLoose.Visible = True
            End If
        End If
        If HandleShippedLoose IsNot Nothing Then
            If bIsVinyl = True Then
                ' Hides "No" whenever the question is not Nothing, even if the visibility rule
                ' above did not show the question.
                If strFrameAssembly = "Frame Setup - Panel(s) Loose" Then
                    HandleShippedLoose.Answers.SetVisible(False, "No")
                End If
            End If
        End If
        ' "Component Back-Order" is added on every call, shown or not, and becomes the conflict
        ' list checked by ValidateInternalAnswers.
        ConflictsItems.Add("Component Back-Order")
        CSSharedFunctions.ValidateInternalAnswers(SourceWindow, HandleShippedLoose, ConflictsItems)
        ValidateCurrentQuestion(HandleShippedLoose)
    End Sub

    ''' <summary>
    ''' Shows the question for vinyl casement, awning, casement bow or casement bay units ordered as
    ''' sash only or frame only. The egress and crank-handle filters later read a "With Hardware"
    ''' value from the Hardware-Accessories group.
    ''' </summary>
    Private Sub Filter_WithHardware(ByVal SourceWindow As WeltaRia.AWindow, ByRef WithHardware As Question)
        If WithHardware Is Nothing Then Return

        Dim strLevel1 As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Unit Type")
        Dim strVintage As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Vintage")
        Dim bIsVinyl As Boolean = CC_IsVinyl(SourceWindow)
        Dim bIsCasement As Boolean = CC_IsCasement(SourceWindow)
        Dim bIsAwning As Boolean = CC_IsAwning(SourceWindow)
        Dim bIsCasementBow As Boolean = CC_IsCasementBow(SourceWindow)
        Dim bIsCasementBay As Boolean = CC_IsCasementBay(SourceWindow)

        If bIsVinyl And (strLevel1 = "Sash Only" Or strLevel1 = "Frame Only") And (bIsCasement Or bIsAwning Or bIsCasementBow Or bIsCasementBay) Then
            WithHardware.Visible = True
            ' For these two vintages, "Yes" is hidden but the question stays visible.
            If strVintage = "Truth 14 Series" Or strVintage = "Roto Hardware" Then
                ' The answer lookup is checked for Nothing first, so a question set without a
                ' "Yes" answer is skipped rather than dereferenced.
                If WithHardware.Answers("Yes") IsNot Nothing Then
                    WithHardware.Answers("Yes").Visible = False
                End If
            End If
        End If

        ValidateCurrentQuestion(WithHardware)
    End Sub

    ''' <summary>
    ''' Shows egress hardware for hinged casement-family units, or for component part kits that
    ''' contain a hinge arm. For Forgent windows it hides "Yes" outside a width range.
    ''' </summary>
    Private Sub Filter_EgressHardwareQuestion(ByVal SourceWindow As WeltaRia.Window, ByRef EgressHardware As Question)
        If EgressHardware Is Nothing Then Return
        Dim bIsLatitude As Boolean
        Dim bIsWindquest As Boolean
        Dim bIsForgent As Boolean
        Dim bIsCasement As Boolean
        Dim bIsCasementBow As Boolean
        Dim bIsCasementBay As Boolean
        bIsLatitude = CC_IsLatitude(SourceWindow)
        bIsWindquest = CC_IsWindquest(SourceWindow)
        bIsForgent = CC_IsForgent(SourceWindow)
        bIsCasement = CC_IsCasement(SourceWindow)
        bIsCasementBow = CC_IsCasementBow(SourceWindow)
        bIsCasementBay = CC_IsCasementBay(SourceWindow)
        Dim strHinging As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Hinging")
        Dim strUnitType As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Unit Type")
        Dim strComponentPart As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Component Part")
        Dim strWithHardware As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Hardware-Accessories", "With Hardware")
        ' Grouped by precedence: (product rule And unit rule) Or (Component Part Kit And hinge-arm
        ' rule). The product rule needs Hinging other than "S" on a Latitude casement, bow or bay,
        ' a Windquest casement or a Forgent casement. The unit rule accepts Complete Unit, Mull
        ' Kit, or Sash or Frame Only with With Hardware "Yes". The kit branch ignores product line
        ' and hinging, and needs a casement only for plain "Hinge Arm".
        If ((bIsLatitude And (bIsCasement Or bIsCasementBay Or bIsCasementBow) And (strHinging <> "S")) _
        Or (bIsWindquest And bIsCasement And (strHinging <> "S")) _
        Or (bIsForgent And bIsCasement And (strHinging <> "S"))) _
        And (strUnitType = "Complete Unit" Or
            strUnitType = "Mull Kit" Or
            (strUnitType = "Sash Only" Or strUnitType = "Frame Only") And (strWithHardware = "Yes")) _
        Or strUnitType = "Component Part Kit" And ((strComponentPart = "Hinge Arm" And bIsCasement) Or
            strComponentPart = "Hinge Arm LL" Or
            strComponentPart = "Hinge Arm UL") Then
            EgressHardware.Visible = True
            ' Example: a Forgent casement 36 wide exceeds 35.5, so "Yes" is hidden. Widths of
            ' exactly 24.75 or 35.5 keep it.
            If bIsForgent Then If SourceWindow.Width < 24.75 Or SourceWindow.Width > 35.5 Then EgressHardware.Answers.SetVisible(False, "Yes")
        End If
        ValidateCurrentQuestion(EgressHardware)
    End Sub

    ''' <summary>
    ''' Shows the question only for frame-only or sash-only outswing casement products that have a
    ''' handle, are not all-stationary, are not a Push Out or EP Push Out model, and are not
    ''' Vivante. If any one condition fails, visibility is left as it was.
    ''' </summary>
    Private Sub Filter_SnubberPrep(ByVal SourceWindow As WeltaRia.AWindow, ByRef SnubberPrep As Question)
        If SnubberPrep Is Nothing Then Return

        Dim strUnitType As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Unit Type")
        Dim strModel As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Model")
        Dim strHandle As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Hardware-Accessories", "Window Hardware")
        Dim bIsCasementProduct As Boolean = CC_IsCasementProduct(SourceWindow)
        Dim bIsInswingCasement As Boolean = CC_IsInswingCasement(SourceWindow)
        Dim bIsInswingFrenchCasement As Boolean = CC_IsInswingFrenchCasement(SourceWindow)
        Dim bIsAllStat As Boolean = CC_IsAllStat(SourceWindow)
        Dim bIsVivante As Boolean = CC_IsVivante(SourceWindow)

        ' The handle check is by substring for "Euro" and "Butt" but by exact match for "No
        ' Hardware". Any handle name containing either word is excluded.
        If (strUnitType = "Frame Only" Or strUnitType = "Sash Only") And
            bIsCasementProduct = True And bIsInswingCasement = False And bIsInswingFrenchCasement = False And
            bIsAllStat = False And Not (strHandle.Contains("Euro") Or strHandle.Contains("Butt") Or strHandle = "No Hardware") And
                Not strModel = "Push Out" And Not strModel = "EP Push Out" And bIsVivante = False Then
            SnubberPrep.Visible = True
        End If
        ValidateCurrentQuestion(SnubberPrep)

    End Sub

    ''' <summary>
    ''' Shows the question for vinyl units in the vent group, or for casement bows or bays, that are
    ''' not all-stationary and are ordered complete, as a mull kit, or as a frame only with
    ''' hardware.
    ''' </summary>
    Private Sub Filter_CrankHandleLoose(ByVal SourceWindow As WeltaRia.AWindow, ByRef CrankHandleLoose As Question)
        If CrankHandleLoose Is Nothing Then Return
        Dim strUnitType As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Unit Type")
        Dim strWithHardware As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Hardware-Accessories", "With Hardware")
        Dim bIsVentCSAWGroup As Boolean = CC_IsVentCSAWGroup(SourceWindow)
        Dim bIsVinyl As Boolean = CC_IsVinyl(SourceWindow)
        Dim bIsCasementBow As Boolean = CC_IsCasementBow(SourceWindow)
        Dim bIsCasementBay As Boolean = CC_IsCasementBay(SourceWindow)
        Dim bIsAllStat As Boolean = CC_IsAllStat(SourceWindow)
        Dim bIsForgent As Boolean = CC_IsForgent(SourceWindow)

        Dim strConflicts As New Generic.List(Of String)

        If bIsVinyl And (bIsVentCSAWGroup Or bIsCasementBow Or bIsCasementBay) Then
            If (strUnitType = "Complete Unit" Or
                strUnitType = "Mull Kit" Or
                (strUnitType = "Frame Only" And strWithHardware = "Yes")) And Not bIsAllStat Then
                CrankHandleLoose.Visible = True
                strConflicts.Add("No")
                strConflicts.Add("Component Back-Order")
            End If
        End If

        ' Runs whether or not the question was shown above. It hides "No" for every Forgent
        ' window.
        If bIsForgent = True Then
            CrankHandleLoose.Answers.SetVisible(False, "No")
        End If

        CSSharedFunctions.ValidateInternalAnswers(SourceWindow, CrankHandleLoose, strConflicts)
        ValidateCurrentQuestion(CrankHandleLoose)
    End Sub
#End Region

End Class
