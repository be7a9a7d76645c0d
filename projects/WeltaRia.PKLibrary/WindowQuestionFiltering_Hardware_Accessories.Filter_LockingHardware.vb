' Filters the hardware questions of a window or door configuration. Each routine reads the current
' answers to other Unit and Hardware-Accessories questions through CSSharedFunctions and computes
' product-family flags. It then decides whether its own Question is shown and which answers stay
' visible. The routines share no state beyond the SourceWindow they read and the Question they
' change in place, so each result reflects whatever those other answers are when it runs. The door
' strike color routine also picks a lookup prefix and keeps only the answers that the PK attribute
' lookup reports as valid for that prefix.
Imports WeltaRia
Imports WeltaRia.Extensions
Imports TormeVex.Extensions

Imports TormeVex

' CLASS: WindowQuestionFiltering_Hardware_Accessories 
Partial Public Class WindowQuestionFiltering_Hardware_Accessories
    Inherits VSAPKLibrary
#Region "Question Filtering Methods"
#Region "PK1 Hardware/Accessories"

    ''' <summary>
    ''' Shows the locking hardware question only for casement-style units, or awnings with
    ''' multi-point locks, that are crank-out Ultra, Heritage or Classic models or Encore VistaLuxe.
    ''' It then narrows the answers to the hardware that matches the series.
    ''' </summary>
    Private Sub Filter_LockingHardware(ByVal SourceWindow As AWindow, ByRef LockingHardware As Question)
        ' Filter routines receive Nothing when the question is absent from the window, so there is
        ' nothing to filter.
        If LockingHardware Is Nothing Then Exit Sub
        Dim applyAWGType As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Unit Type", True, "")
        Dim vintage As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Vintage", True, "")
        Dim applyUnitModel As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Model", True, "")
        Dim applyHardware As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Hardware-Accessories", "Apply Hardware", True, "")
        Dim windowHardware As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Hardware-Accessories", "Window Hardware", True, "")
        Dim operatingHardware As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Hardware-Accessories", "Operating Hardware", True, "")
        Dim AwningMPHardware As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Hardware-Accessories", "Awning Multi-Point Hardware", True, "")
        Dim bIsCasement As Boolean = CSSharedFunctions.CC_IsCasement(SourceWindow)
        Dim bIsFrenchCasement As Boolean = CSSharedFunctions.CC_IsFrenchCasement(SourceWindow)
        Dim bIsAwning As Boolean = CSSharedFunctions.CC_IsAwning(SourceWindow)
        Dim bIsCasementBay As Boolean = CSSharedFunctions.CC_IsCasementBay(SourceWindow)
        Dim bIsCasementBow As Boolean = CSSharedFunctions.CC_IsCasementBow(SourceWindow)
        Dim bIsUltra As Boolean = CSSharedFunctions.CC_IsUltra(SourceWindow)
        Dim bIsHeritage As Boolean = CSSharedFunctions.CC_IsHeritage(SourceWindow)
        Dim bIsVistaLuxe As Boolean = CSSharedFunctions.CC_IsVistaLuxe(SourceWindow)
        Dim bIsClassic As Boolean = CSSharedFunctions.CC_IsClassic(SourceWindow)
        Dim WindowType As WindowTypes = SourceWindow.WindowType

        ' VB gives And higher precedence than Or, so the middle group reads as Complete Unit, Mull
        ' Kit, Frame Only, or (Sash Only with Apply Hardware = Yes); the Apply Hardware answer
        ' only matters for Sash Only. For example, a Heritage crank-out casement with Unit Type
        ' Frame Only passes even if Apply Hardware is No. In the last group, Contains("Crank Out")
        ' applies only to the Ultra/Heritage/Classic side.
        If (bIsCasement Or bIsFrenchCasement Or bIsCasementBay Or bIsCasementBow Or (bIsAwning And AwningMPHardware = "Multi-Point Lock")) And _
            (applyAWGType = "Complete Unit" Or applyAWGType = "Mull Kit" Or applyAWGType = "Frame Only" Or applyAWGType = "Sash Only" And applyHardware = "Yes") AndAlso _
            ((bIsUltra Or bIsHeritage Or bIsClassic) And applyUnitModel.Contains("Crank Out") Or _
            (bIsVistaLuxe And (windowHardware = "Standard - Encore"))) Then

            LockingHardware.Visible = True
            ' Clearing every answer first means only the answers re-enabled below survive. An
            ' Ultra unit whose operating hardware is neither E-Gard Plus nor Stainless Steel ends
            ' up visible with no answers.
            LockingHardware.HideAllAnswers()
            If bIsHeritage Or bIsClassic Or bIsVistaLuxe Then
                LockingHardware.Answers.SetVisible(True, "Stainless Steel")
            ElseIf bIsUltra And operatingHardware = "E-Gard Plus" Then
                LockingHardware.Answers.SetVisible(True, "E-Gard Plus")
            ElseIf bIsUltra And operatingHardware = "Stainless Steel" Then
                LockingHardware.Answers.SetVisible(True, "Stainless Steel")
            End If

            ' French casements always get Stainless Steel, even on Ultra units whose operating
            ' hardware selected E-Gard Plus, so both answers can be visible together.
            If bIsFrenchCasement Then
                LockingHardware.Answers.SetVisible(True, "Stainless Steel")
            End If

        End If

        'Turn off Locking Hardware question for Casement/Awning when Unit has Fixed Transom
        If WindowType = WindowTypes.FixedTransom And (bIsCasement Or bIsAwning) Then
            ' Runs after the show logic, so it overrides any earlier decision for a fixed transom
            ' casement or awning.
            LockingHardware.Visible = False
        End If

        ' Revalidation happens after visibility is settled, so the current answer is checked
        ' against the final answer set.
        ValidateCurrentQuestion(LockingHardware, Nothing)
    End Sub

    ''' <summary>
    ''' Shows the bypass handle question only for Latitude sliding doors that are not
    ''' all-stationary, with Unit Type Complete Unit or Mull Kit.
    ''' </summary>
    Private Sub Filter_BypassHandle(ByVal SourceWindow As AWindow, ByRef BypassHandle As Question)
        'Filter the bypass handle based on logic
        If BypassHandle Is Nothing Then Exit Sub
        Dim applyAWGType As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Unit Type", True, "")
        Dim bIsSlidingDoor As Boolean = CSSharedFunctions.CC_IsSlidingDoor(SourceWindow)
        Dim bIsAllStat As Boolean = CSSharedFunctions.CC_IsAllStat(SourceWindow)
        ' Acts as a pass/fail flag. Each check below can only turn it to No, so the question is
        ' shown only when every check passes.
        Dim visibles As String = "Yes"


        ' SeriesName is compared with a substring test, so any series name containing Latitude
        ' qualifies.
        If Not SourceWindow.SeriesName.ToString.Contains("Latitude") Then visibles = "No"
        If Not bIsSlidingDoor = True Then visibles = "No"
        If bIsAllStat Then visibles = "No"
        ' Any other unit type, such as Sash Only or Frame Only, blocks the handle.
        If Not (applyAWGType = "Complete Unit") And Not (applyAWGType = "Mull Kit") Then visibles = "No"

        ' Visible is only ever set to True here. When a check fails, the question's existing
        ' visibility is left as it is.
        If (Not BypassHandle Is Nothing) AndAlso visibles = "Yes" Then
            BypassHandle.Visible = True
        End If
        ValidateCurrentQuestion(BypassHandle, Nothing)

    End Sub
    ''' <summary>
    ''' Decides whether the door strike color question appears. It then picks a strike lookup prefix
    ''' from the series, swing and handle color, and keeps only the answers the lookup allows for
    ''' that prefix. Later rules then override the result for electronic hardware, lock pulls,
    ''' folding hardware packages and dev-server users.
    ''' </summary>
    Private Sub Filter_DoorStrikeColorQuestion(ByVal SourceWindow As AWindow, ByRef DoorStrikeColor As Question)
        If DoorStrikeColor Is Nothing Then Exit Sub
        Dim SomeAnswers As New List(Of String)
        Dim DoorStrikeColorPrefix As String = ""
        Dim bIsInteriorSDoor As Boolean
        Dim bIsVinyl As Boolean
        Dim bIsFrenchHinged As Boolean
        Dim bIsFoldingDoorOrWindow As Boolean
        Dim bIsMultiSlide As Boolean
        Dim bIsSlidingDoor As Boolean
        Dim bIsLiftAndSlide As Boolean
        Dim bIsExteriorDoor As Boolean
        Dim bIsPivotDoorExterior As Boolean
        Dim bIsVistaLuxeAL As Boolean
        Dim bIsAshleyNorton As Boolean
        Dim bUserServer As Boolean
        Dim bIsVivante As Boolean
        Dim doorHardware As String = "", handleType As String = "", doorHandleColor As String = "", strikePrep As String = ""
        Dim cpnp As String = ""
        Dim panelHinging As String = "", operation As String = "", astragal As String = "", compPart As String = ""
        Dim applyAWGType As String
        Dim bShowStrike As Boolean = False
        Dim DoorStrike As String = ""

        bIsInteriorSDoor = CSSharedFunctions.CC_IsInteriorSwingingDoor(SourceWindow)
        bIsVinyl = CSSharedFunctions.CC_IsVinyl(SourceWindow)
        bIsFrenchHinged = CSSharedFunctions.CC_IsFrenchHinged(SourceWindow)
        bIsFoldingDoorOrWindow = CSSharedFunctions.CC_IsFoldingDoorOrWindow(SourceWindow)
        bIsMultiSlide = CSSharedFunctions.CC_IsMultiSlide(SourceWindow)
        bIsSlidingDoor = CSSharedFunctions.CC_IsSlidingDoor(SourceWindow)
        bIsLiftAndSlide = CSSharedFunctions.CC_IsLiftandSlide(SourceWindow)
        bIsExteriorDoor = CSSharedFunctions.CC_IsExteriorDoor(SourceWindow)
        bIsPivotDoorExterior = If(CSSharedFunctions.CC_IsPivotDoor(SourceWindow) And Not CSSharedFunctions.CC_IsVistaLuxeAL(SourceWindow), True, False)
        bIsVistaLuxeAL = CSSharedFunctions.CC_IsVistaLuxeAL(SourceWindow)
        bIsVivante = CSSharedFunctions.CC_IsVivante(SourceWindow)
        bUserServer = CSSharedFunctions.CC_IsUserOnDevServer(SourceWindow)
        bIsAshleyNorton = CSSharedFunctions.CC_IsAshleyNorton(SourceWindow)

        doorHardware = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Hardware-Accessories", "Door Hardware", True, "")
        handleType = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Hardware-Accessories", "Door Handle Type", True, "")
        doorHandleColor = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Hardware-Accessories", "Hardware Color", True, "")
        strikePrep = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Hardware-Accessories", "Strike Prep on Astragal", True, "")
        applyAWGType = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Unit Type", True, "")
        astragal = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Sub Unit Type", True, "")
        panelHinging = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Hinging", True, "")
        operation = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Operation", True, "")
        compPart = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Component Part", True, "")

        ' Sliding, multi-slide, lift-and-slide, Vivante and VistaLuxe AL units leave before any
        ' visibility change or revalidation, so the question keeps its prior state for them.
        If bIsMultiSlide Or bIsSlidingDoor Or bIsLiftAndSlide Or bIsVivante Or bIsVistaLuxeAL Then Exit Sub
        ' The panel role from the "287" lookup, derived from hinging, sub unit type and operation.
        ' It is compared with Inactive below to recognise the inactive sash of a pair.
        cpnp = CommonConstants.PK_LookupAttribute(SourceWindow, "287", panelHinging, astragal, operation)

        'Strike Color represents the strike color of the component being selected
        'If the Apply Frame Only is selected then show the strike color based on what is selected
        'Folding Hardware is located on the sash so if is apply sash and only then show on Sash's strike
        'No Lock - Bore Options w/ 2-Point Flush Bolt has a strike that is centered on the sash 
        If bIsFoldingDoorOrWindow Then
            ' Folding units show the strike when the hardware answer mentions Apply Strikes. On
            ' Complete Unit or Mull Kit they also show it for multi-point or single-point locks.
            If doorHardware.Contains("Apply Strikes") Then
                bShowStrike = True
            ElseIf (applyAWGType = "Complete Unit" Or applyAWGType = "Mull Kit") And (doorHardware = "Multi-Point Lock" Or doorHardware = "Single Point Lock") Then
                bShowStrike = True
            End If
        ElseIf applyAWGType = "Complete Unit" Or applyAWGType = "Mull Kit" OrElse applyAWGType = "Sash Only" _
                    And astragal = "All" Then
            ' Any handle type answer qualifies, as does the flush-bolt bore option on an inswing.
            ' Interior swinging doors never show the strike on this path.
            If (Not handleType = "" Or doorHardware = "No Lock - Bore Options w/ 2 Point Flush Bolt" And operation = "Inswing") And Not bIsInteriorSDoor Then
                bShowStrike = True
            End If
        ElseIf applyAWGType = "Sash Only" And cpnp = "Inactive" Then
            ' By precedence, the strike prep answer only constrains the 2 Point Flushbolt case.
            ' For example, Multi-Point Prep Apply Guts on an inactive sash shows the strike
            ' whatever the strike prep is.
            If doorHardware = "Multi-Point Prep Apply Guts" Or doorHardware = "Single Point Prep Apply Guts" _
            OrElse (doorHardware = "2 Point Flushbolt Prep Apply Guts") And (strikePrep = "Multi-Point Prep" Or strikePrep = "Single Point Prep") Then
                bShowStrike = True
            End If
        ElseIf applyAWGType = "Frame Only" Then
            ' Multi-point prep strikes are excluded only for outswing French hinged units, and
            ' single-point prep strikes for any French hinged unit. Electronic multi-point prep
            ' strikes always qualify.
            If doorHardware = "Multi-Point Prep Apply Strikes" And Not ((operation = "Outswing") And bIsFrenchHinged) _
                OrElse (doorHardware = "Single Point Prep Apply Strikes") And Not (bIsFrenchHinged) _
                OrElse (doorHardware = "Electronic Multi-Point Prep Apply Strikes") Then
                bShowStrike = True
            End If
        ElseIf applyAWGType = "Component Part Kit" Then
            ' Component part kits show a strike only on vinyl units ordering a strike or tongue
            ' strike.
            If bIsVinyl Then
                If compPart = "Tongue Strike" Or compPart = "Strike" Then
                    bShowStrike = True
                End If
            End If
        ElseIf applyAWGType = "Sill Only" Then
            bShowStrike = False
        End If
        If (Not DoorStrikeColor Is Nothing) And bShowStrike Then
            DoorStrikeColor.Visible = True
            ' These two finishes are hidden for all hardware other than Full Length Lock Pull.
            ' Full Length Lock Pull has all answers hidden further down anyway.
            If doorHardware <> "Full Length Lock Pull" Then
                DoorStrikeColor.Answers.SetVisible(False, "Satin Stainless Steel")
                DoorStrikeColor.Answers.SetVisible(False, "Black Suede")
            End If
        End If
        'Based on the door handle set the answers on the
        If (Not DoorStrikeColor Is Nothing) AndAlso Not bIsVinyl Then
            If SourceWindow.SeriesName = "VistaLuxe Collection" And bIsExteriorDoor And operation = "Inswing" _
                    And (doorHandleColor.Contains("Matte Black") Or doorHandleColor.Contains("Flat Black")) Then
                DoorStrikeColorPrefix = "XD3"
                ' SomeAnswers is handed to ValidateInternalAnswers at the end. It stays empty for
                ' vinyl units and for combinations no branch matches.
                SomeAnswers.Add("Antique Brass")
                SomeAnswers.Add("Bright Brass")
                SomeAnswers.Add("Oil Rubbed")
                SomeAnswers.Add("Rustic Umber")
                SomeAnswers.Add("Smoky Gray")
                SomeAnswers.Add("Stainless Steel")
            ElseIf SourceWindow.SeriesName = "VistaLuxe Collection" And bIsExteriorDoor And operation = "Inswing" _
                    And (doorHandleColor.Contains("White Bronze") _
                    Or doorHandleColor.Contains("Satin Nickel") Or doorHandleColor.Contains("Polished Chrome")) Then
                DoorStrikeColorPrefix = "XD3"
                SomeAnswers.Add("Antique Brass")
                SomeAnswers.Add("Bright Brass")
                SomeAnswers.Add("Oil Rubbed")
                SomeAnswers.Add("Rustic Umber")
                SomeAnswers.Add("Smoky Gray")
                SomeAnswers.Add("Matte Black")
            ElseIf SourceWindow.SeriesName = "VistaLuxe Collection" And bIsExteriorDoor And operation = "Inswing" _
            And (doorHandleColor = "Rustic Umber" Or doorHandleColor.Contains("Dark Bronze") Or doorHandleColor.Contains("Dark Oil Rubbed")) Then
                DoorStrikeColorPrefix = "XD3"
                SomeAnswers.Add("Antique Brass")
                SomeAnswers.Add("Bright Brass")
                SomeAnswers.Add("Oil Rubbed")
                SomeAnswers.Add("Smoky Gray")
                SomeAnswers.Add("Matte Black")
                SomeAnswers.Add("Stainless Steel")
            ElseIf SourceWindow.SeriesName = "VistaLuxe Collection" And bIsExteriorDoor And operation = "Outswing" _
            And (doorHandleColor.Contains("Matte Black") Or doorHandleColor.Contains("Flat Black")) Then
                DoorStrikeColorPrefix = "XD10"
                SomeAnswers.Add("Bright Brass")
                SomeAnswers.Add("Smoky Gray")
                SomeAnswers.Add("Stainless Steel")
                SomeAnswers.Add("Rustic Umber")
            ElseIf SourceWindow.SeriesName = "VistaLuxe Collection" And bIsExteriorDoor And operation = "Outswing" _
              And (doorHandleColor.Contains("White Bronze") _
              Or doorHandleColor.Contains("Satin Nickel") Or doorHandleColor.Contains("Polished Chrome")) Then
                DoorStrikeColorPrefix = "XD10"
                SomeAnswers.Add("Bright Brass")
                SomeAnswers.Add("Smoky Gray")
                SomeAnswers.Add("Matte Black")
                SomeAnswers.Add("Rustic Umber")
            ElseIf SourceWindow.SeriesName = "VistaLuxe Collection" And bIsExteriorDoor And operation = "Outswing" _
            And (doorHandleColor = "Rustic Umber" Or doorHandleColor.Contains("Dark Bronze") Or doorHandleColor.Contains("Dark Oil Rubbed")) Then
                DoorStrikeColorPrefix = "XD10"
                SomeAnswers.Add("Bright Brass")
                SomeAnswers.Add("Smoky Gray")
                SomeAnswers.Add("Stainless Steel")
                SomeAnswers.Add("Matte Black")
            ElseIf SourceWindow.SeriesName = "VistaLuxe Collection" And bIsExteriorDoor And operation = "Outswing" Then
                ' An outswing VistaLuxe exterior door whose handle color matches none of the
                ' families above still gets the XD10 prefix, but with no extra answer list.
                DoorStrikeColorPrefix = "XD10"
            End If
            ' For folding units, the hardware color package replaces the prefix chosen above. An
            ' unlisted package keeps whatever prefix was already set.
            If CSSharedFunctions.CC_IsFoldingDoorOrWindow(SourceWindow) Then
                Dim WinSetHardwarePackage As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Hardware-Accessories", "Hardware Color Package", True, "")
                If WinSetHardwarePackage = "Bright Brass" Then
                    DoorStrikeColorPrefix = "BB"
                ElseIf WinSetHardwarePackage = "Satin Nickel" Or WinSetHardwarePackage = "Chrome" Then
                    DoorStrikeColorPrefix = "SS"
                ElseIf WinSetHardwarePackage = "Matte Black" Then
                    DoorStrikeColorPrefix = "MB"
                End If
            End If
        ElseIf Not doorHandleColor = "Bright Brass - PVD" Then
            ' Vinyl units use XD5 unless the handle is Bright Brass PVD, which uses BB.
            DoorStrikeColorPrefix = "XD5"
        Else
            DoorStrikeColorPrefix = "BB"
        End If

        ' With a prefix, every answer is hidden and then re-shown only when the "139" lookup
        ' returns the text True for the prefix and answer name. With no prefix, the visibility set
        ' earlier stands.
        If Not DoorStrikeColorPrefix = "" AndAlso Not DoorStrikeColor Is Nothing Then
            DoorStrikeColor.HideAllAnswers()
            For Each dAnswer As Answer In DoorStrikeColor.Answers
                DoorStrike = CommonConstants.PK_LookupAttribute(SourceWindow, "139", DoorStrikeColorPrefix, dAnswer.BackendName, "-")
                If DoorStrike = "True" Then
                    dAnswer.Visible = True
                End If
            Next
        End If

        ' Electronic hardware overrides the lookup result and leaves only Stainless Steel.
        If doorHardware.Contains("Electronic") Then
            DoorStrikeColor.HideAllAnswers()
            DoorStrikeColor.Answers.SetVisible(True, "Stainless Steel")
        End If

        ' Applied after the Electronic rule, so a Full Length Lock Pull ends with no visible
        ' answers.
        If doorHardware = "Full Length Lock Pull" Then
            DoorStrikeColor.HideAllAnswers()
        End If
        ' Adds the Strike Prep Only answer on top of the filtered set for dev-server users on a
        ' sash-only order for all panels or for an inactive panel.
        If bUserServer AndAlso applyAWGType = "Sash Only" And (astragal = "All" OrElse cpnp = "Inactive") Then
            DoorStrikeColor.Answers.SetVisible(True, "Strike Prep Only")
        End If
        If bIsExteriorDoor OrElse bIsFoldingDoorOrWindow Then
            ' When translation 35 is allowed, a saved Oil Rubbed answer moves to Rustic Umber, but
            ' only if Rustic Umber is present and visible. The move must happen before Oil Rubbed
            ' is hidden on the next lines.
            If CSSharedFunctions.QATranslate_IsTranslateAllowed(SourceWindow, 35) AndAlso DoorStrikeColor.CurrentAnswer Is Nothing = False AndAlso DoorStrikeColor.CurrentAnswerBackendName = "Oil Rubbed" AndAlso DoorStrikeColor.Answers.Item("Rustic Umber") Is Nothing = False AndAlso DoorStrikeColor.Answers.Item("Rustic Umber").Visible = True Then
                DoorStrikeColor.CurrentAnswer = DoorStrikeColor.Answers.Item("Rustic Umber")
            End If
            ' Oil Rubbed is hidden for every exterior or folding unit, whether or not the
            ' translation above ran.
            If DoorStrikeColor.Answers.Item("Oil Rubbed") Is Nothing = False Then
                DoorStrikeColor.Answers.Item("Oil Rubbed").Visible = False
            End If
        End If

        CSSharedFunctions.ValidateInternalAnswers(SourceWindow, DoorStrikeColor, SomeAnswers)

        ValidateCurrentQuestion(DoorStrikeColor, SourceWindow)


    End Sub
    ''' <summary>
    ''' Shows the stile locks question for folding units without stationary panels, on multi-panel
    ''' layouts or single panels flagged as primary. It then hides the prep or non-prep answers
    ''' according to what is being ordered, and remaps a hidden selection to its prep equivalent.
    ''' </summary>
    Private Sub Filter_StileLocks(ByVal SourceWindow As AWindow, ByRef StileLocks As Question)
        If StileLocks Is Nothing Then Exit Sub
        'we're placing the locking hardware stile questions  in different places for folding doors
        'specifically if we check that "Yes" is the answer to "include folding hardware kit"
        'then we want to remove that answer from the selection of available answers
        Dim bIsFoldingDoorOrWindow As Boolean = CSSharedFunctions.CC_IsFoldingDoorOrWindow(SourceWindow)
        Dim bIsFoldingDoorWinSashOnly As Boolean
        Dim bIsVistaLuxeAL As Boolean = CSSharedFunctions.CC_IsVistaLuxeAL(SourceWindow)
        Dim applyAWGType As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Unit Type", True, "")
        Dim astragalCode As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Sub Unit Type", True, "")
        Dim stationaryPanel As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Stationary Panels", True, "")
        Dim isStilesOnPrimaryPanel As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Hardware-Accessories", "Stile Locks on Primary Panel", True, "")
        Dim ITStrike As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Hardware-Accessories", "Head Strike Color", True, "")
        Dim ISStrike As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Hardware-Accessories", "Sill Strike Color", True, "")
        Dim compPart As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Component Part", True, "")
        Dim includeFoldingKitYesNo As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Hardware-Accessories", "Include Folding Hardware Kit", True, "")
        ' DoorWidth holds the number of panels wide so the Folding Door logic can perform a calculation
        Dim DoorWidth As Single = 0
        ' The layout question is looked up by name. When it is absent, DoorWidth stays 0, which
        ' does not equal 1 and so is treated like a multi-panel layout.
        If (Not SourceWindow.ParentWindowset.LayoutQuestions("Number of Panels Wide") Is Nothing) Then
            DoorWidth = SourceWindow.ParentWindowset.LayoutQuestions("Number of Panels Wide").CurrentFloatValue
        End If


        ' The sash-only helper's result is converted with CBool and only consulted for Sash Only
        ' orders whose sub unit type is not All.
        bIsFoldingDoorWinSashOnly = CBool(GetFoldingDoorWindowSashOnlyInfo_StileLocks(SourceWindow))
        ' And binds tighter than Or, so each unit type carries its own extra test: Sash Only needs
        ' all panels or the sash-only flag, and Frame Only needs at least one of the head and sill
        ' strikes to be other than No Strike - No Prep. For example, Frame Only with both strikes
        ' set to No Strike - No Prep fails.
        If (Not StileLocks Is Nothing) AndAlso bIsFoldingDoorOrWindow AndAlso Not stationaryPanel = "Yes" AndAlso (Not DoorWidth = 1 Or (DoorWidth = 1 And isStilesOnPrimaryPanel = "Yes")) AndAlso _
        (applyAWGType = "Complete Unit" Or applyAWGType = "Mull Kit" Or applyAWGType = "Sash Only" And _
         (astragalCode = "All" Or (Not astragalCode = "All" And bIsFoldingDoorWinSashOnly)) Or _
         applyAWGType = "Frame Only" And Not (ITStrike = "No Strike - No Prep" And ISStrike = "No Strike - No Prep")) And _
        Not bIsVistaLuxeAL Then

            StileLocks.Visible = True
            ' By precedence, the folding kit answer starting with Yes is only required for Sash
            ' Only. Complete Unit and Mull Kit always lose the prep answers, and Sash Only without
            ' the kit keeps every answer.
            If applyAWGType = "Complete Unit" Or applyAWGType = "Mull Kit" OrElse applyAWGType = "Sash Only" _
            And includeFoldingKitYesNo.StartsWith("Yes") Then
                StileLocks.Answers.SetVisible(False, "Flush Bolts Prep")
                StileLocks.Answers.SetVisible(False, "Concealed Shoot Bolts Prep")
            ElseIf applyAWGType = "Frame Only" Then
                StileLocks.Answers.SetVisible(False, "Flush Bolts")
                StileLocks.Answers.SetVisible(False, "Concealed Shoot Bolts")
                ' A Frame Only order whose saved answer was just hidden is moved to the matching
                ' prep answer, if that answer exists, instead of being left on a hidden answer.
                ' For example, Flush Bolts becomes Flush Bolts Prep.
                If Not StileLocks.CurrentAnswer Is Nothing AndAlso Not StileLocks.CurrentAnswer.Visible Then
                    Select Case StileLocks.CurrentAnswer.BackendName
                        Case "Flush Bolts"
                            If Not StileLocks.Answers.Item("Flush Bolts Prep") Is Nothing Then StileLocks.CurrentAnswer = StileLocks.Answers.Item("Flush Bolts Prep")
                        Case "Concealed Shoot Bolts"
                            If Not StileLocks.Answers.Item("Concealed Shoot Bolts Prep") Is Nothing Then StileLocks.CurrentAnswer = StileLocks.Answers.Item("Concealed Shoot Bolts Prep")
                    End Select
                End If
            End If
        ElseIf (Not StileLocks Is Nothing) AndAlso bIsFoldingDoorOrWindow AndAlso compPart = "Stile Locks Handle" Then
            StileLocks.Visible = True
            StileLocks.HideAllAnswers()
            StileLocks.Answers.SetVisible(True, "Concealed Shoot Bolts")
        End If
        ' Runs on every path, including when neither branch matched and the question's visibility
        ' was not changed here.
        ValidateCurrentQuestion(StileLocks, Nothing)

    End Sub


#End Region
#End Region
End Class
