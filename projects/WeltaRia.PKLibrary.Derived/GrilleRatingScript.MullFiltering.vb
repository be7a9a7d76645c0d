' Decides which mull options, mull answers and windowset mull-hiding switches are offered for one
' mull, after the base class has filtered it. It first makes each option visible only if it has
' answers. It then walks every window in the group to gather boolean facts about series,
' performance rating, door and tilt types, frame construction and materials, and checks the mull's
' four neighbouring sets for swinging doors. Those facts drive a long chain of rules that hide or
' re-show options and answers and set the Hide flags on the windowset; later rules can undo
' earlier ones, so their order matters. It finishes by validating the mull through a MullHelper,
' with a PropertyBag key guarding against re-entry, and then runs the extensible QA filtering
' hook.
Imports ZALDETIA.Business.Common
Imports ZALDETIA.Business.PK
Imports TormeVex
Imports ZALDETIA.Business.PK.QuoteControllers
Imports ZALDETIA.Business.PK.TransformationControllers
Imports ZALDETIA.Interface
Imports ZALDETIA.ServiceInterface
Imports WeltaRia
Imports System.Math
Partial Public Class GrilleRatingScript
 Inherits GeneratedScript_TransformLogic

    ''' <summary>
    ''' SourceWindowset may be Nothing, and every change to it below is guarded. SourceMull and
    ''' SourceWindowGroup are used without checks, and the later series tests read WindowSets(0), so
    ''' the group is expected to hold at least one windowset.
    ''' </summary>
    Public Overrides Sub MullFiltering(ByVal SourceWindowGroup As WeltaRia.AWindowGroup, ByVal SourceWindowset As WeltaRia.AWindowset, ByVal SourceMull As WeltaRia.Mull)
        ' Base filtering runs first. Any Visible value it leaves on an option is then replaced by
        ' the answer-count test in the loop below.
        MyBase.MullFiltering(SourceWindowGroup, SourceWindowset, SourceMull)
        ' These flags are collected once for the whole group and read by the rules further down.
        ' Most are only ever raised to True inside the loops, so each means "at least one window
        ' in the group matches". bl_HasInternal and bl_IsUserOnDevServer are the exceptions and
        ' are overwritten for every window.
        Dim bl_HasDoors As Boolean
        Dim bl_HasDeepJamb As Boolean
        Dim bl_HasTeutonicTiltSlide As Boolean
        Dim bl_HasTeutonicTiltTurn As Boolean
        Dim bl_HasTeutonic As Boolean
        Dim bl_HasTeutopnicImpactDZone4Limit As Boolean
        Dim bl_HasTeutopnicHurricaneZoneLimit As Boolean
        Dim bl_HasTeutonicSlidingDoor As Boolean
        Dim bl_HasBasicFrame As Boolean
        Dim bl_HasTeutopnicBlastLimit As Boolean
        Dim bl_HasClassic As Boolean
        Dim bl_IsDoorSwingingOutwards As Boolean
        Dim bl_HasFinsihedFrame As Boolean
        Dim bl_HasFlushUnits As Boolean
        Dim bl_HasForgent As Boolean
        Dim bl_HasForgentGlastra As Boolean
        Dim bl_HasForgentWood As Boolean
        Dim bl_HasImpactMullLimit As Boolean
        Dim bl_HasOWClassic As Boolean
        Dim bl_HasSteel As Boolean
        Dim bl_HasDoubleSingleHungStudio As Boolean
        Dim bl_HasVinyl As Boolean
        Dim bl_HasLatitudeSlidingDoors As Boolean
        Dim bl_HasVivante As Boolean
        Dim bl_HasWindquest As Boolean
        Dim bl_HasImpactD As Boolean
        Dim bl_HasReplacement As Boolean
        Dim bl_HasFactoryChanges As Boolean
        Dim bl_HasTeutonicExterior As Boolean
        Dim bl_HasInternal As Boolean
        Dim bl_HasLeftWindows As Boolean
        Dim bl_HasAllWideLimit As Boolean
        Dim bl_HasTwoNarrowAndOneWideLimit As Boolean
        Dim bl_HasAllFactoryNawWideLimit As Boolean
        Dim bl_HasVertSpread As Boolean
        Dim bl_HasRightWindows As Boolean
        Dim bl_HasMull As Boolean
        Dim bl_IsUserOnDevServer As Boolean
        Dim bl_HasMidnight As Boolean
        Dim bl_HasNorthAmericanGrid As Boolean
        Dim bl_HasGrid As Boolean
        Dim bl_HasattachNoMullAwayTop As Boolean
        Dim bl_IsCorner As Boolean
        Dim bl_IsBoxedCorner As Boolean
        Dim bl_IsMiteredCorner As Boolean
        ' This is the baseline: an option starts visible only if GetMullOptionAnswers returns at
        ' least one answer for this mull. Later rules mostly hide options, but the Forgent wood
        ' block sets Visible to True directly and can re-show an option this test hid.
        For Each lo_MullOption As MullOption In SourceMull.MullOptions
            Dim Answers As AnswerList = GetMullOptionAnswers(lo_MullOption, SourceMull)
            lo_MullOption.Visible = True
            If Answers.Count = 0 Then lo_MullOption.Visible = False
        Next
        ' Every cumulative flag is reset before the first scan, so a flag is True only if some
        ' window in this call raises it.
        bl_HasClassic = False
        bl_HasVinyl = False
        bl_HasTeutonic = False
        bl_HasForgent = False
        bl_HasForgentWood = False
        bl_HasForgentGlastra = False
        bl_HasVivante = False
        bl_HasWindquest = False
        bl_HasImpactD = False
        bl_HasReplacement = False
        bl_HasFactoryChanges = False
        bl_HasTeutopnicImpactDZone4Limit = False
        bl_HasTeutopnicHurricaneZoneLimit = False
        bl_HasLatitudeSlidingDoors = False
        bl_IsDoorSwingingOutwards = False
        bl_HasBasicFrame = False
        bl_HasFinsihedFrame = False
        bl_HasFlushUnits = False
        bl_HasOWClassic = False
        bl_HasDoubleSingleHungStudio = False
        bl_HasDeepJamb = False
        bl_HasNorthAmericanGrid = False
        bl_HasTeutonicExterior = False
        bl_HasDoors = False
        bl_HasTeutonicTiltSlide = False
        bl_HasTeutonicTiltTurn = False
        bl_HasImpactMullLimit = False
        bl_HasTeutopnicBlastLimit = False
        bl_HasInternal = False
        bl_IsUserOnDevServer = False
        bl_HasSteel = False
        bl_HasTeutonicSlidingDoor = False
        bl_HasMidnight = False
        ' The first pass covers every window of every set in the group, not only the sets touching
        ' this mull. A single matching window anywhere therefore changes the options of this mull.
        For Each lo_Windowset As Windowset In SourceWindowGroup.WindowSets
            For Each lo_Window As Window In lo_Windowset.Windows
                ' Both values are reassigned for each window. After the loops they hold the result
                ' for the last window visited, and the later rules that test them use that last
                ' value.
                bl_HasInternal = CSSharedFunctions.CC_IsInternal(lo_Window)
                bl_IsUserOnDevServer = CSSharedFunctions.CC_IsUserOnDevServer(lo_Window)
                ' A clad-profile answer of "Yes" counts as classic even outside the classic
                ' series. The outswing check runs only for windows that passed this test, and
                ' together with doors on both sides it drives the outswing rules.
                If lo_Window.SeriesName = "Classic Series" Or CSSharedFunctions.GetQuestionCurrentBackEndValue(lo_Window, "Unit", "Clad Profile", True, "") = "Yes" Then
                    bl_HasClassic = True
                    If CSSharedFunctions.GetQuestionCurrentBackEndValue(lo_Window, "Unit", "Operation", True, "") = "Outswing" Then
                        bl_IsDoorSwingingOutwards = True
                    End If
                End If
                ' Performance and model answers are read once per window and reused by the series
                ' checks that follow.
                Dim ls_MullMateriel_Performance As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(lo_Window, "Performance", "Performance", True, "")
                Dim ls_NonQuickshipModel As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(lo_Window, "Unit", "Model", True, "")
                ' Any rating containing "Impact Missile" raises this limit whatever the series.
                ' Only the Forgent option and answer rules read it later.
                If ls_MullMateriel_Performance.Contains("Impact Missile") Then
                    bl_HasImpactMullLimit = True
                End If
                If lo_Window.SeriesName = "Windquest Series" Then
                    bl_HasWindquest = True
                    ' Ratings are compared exactly. The rated pair sets bl_HasImpactD, the
                    ' matching "- Not Rated" pair sets bl_HasReplacement, and any other rating
                    ' sets neither. For example, "Impact Missile D - Zone 4 - Not Rated" fails the
                    ' first test and takes the second.
                    If ls_MullMateriel_Performance = "Impact Missile D - Zone 4" Or ls_MullMateriel_Performance = "High Velocity Hurricane Zone" Then
                        bl_HasImpactD = True
                    ElseIf ls_MullMateriel_Performance = "Impact Missile D - Zone 4 - Not Rated" Or ls_MullMateriel_Performance = "High Velocity Hurricane Zone - Not Rated" Then
                        bl_HasReplacement = True
                    End If
                    ' A Replacement model sets bl_HasFactoryChanges. Later, that flag lets a
                    ' customer-answered structural mull be moved to a "Kit w/ Rectangular" answer.
                    If ls_NonQuickshipModel = "Replacement" Then
                        bl_HasFactoryChanges = True
                    End If
                End If
                If lo_Window.SeriesName = "Teutonic Series" Then
                    bl_HasTeutonic = True
                    If ls_NonQuickshipModel.Contains("North American") Then
                        bl_HasNorthAmericanGrid = True
                    End If
                    ' The same exact rating pairs map to the Zone 4 and hurricane limits for this
                    ' series. A rating containing "Blast" is tested only when neither pair
                    ' matched.
                    If ls_MullMateriel_Performance = "Impact Missile D - Zone 4" Or ls_MullMateriel_Performance = "High Velocity Hurricane Zone" Then
                        bl_HasTeutopnicImpactDZone4Limit = True
                    ElseIf ls_MullMateriel_Performance = "Impact Missile D - Zone 4 - Not Rated" Or ls_MullMateriel_Performance = "High Velocity Hurricane Zone - Not Rated" Then
                        bl_HasTeutopnicHurricaneZoneLimit = True
                    ElseIf ls_MullMateriel_Performance.Contains("Blast") Then
                        bl_HasTeutopnicBlastLimit = True
                    End If
                    ' Door-type helpers feed the vinyl Teutonic option rules and the third pass.
                    ' Sliding doors and sliding-door transoms both count toward
                    ' bl_HasTeutonicSlidingDoor.
                    If CSSharedFunctions.CC_IsTeutonicEntranceDoor(lo_Window) Then
                        bl_HasTeutonicExterior = True
                    End If
                    If CSSharedFunctions.CC_IsExteriorDoor(lo_Window) Then
                        bl_HasDoors = True
                    End If
                    If CSSharedFunctions.CC_IsTiltSlideDoor(lo_Window) Then
                        bl_HasTeutonicTiltSlide = True
                    End If
                    If CSSharedFunctions.CC_IsSlidingDoor(lo_Window) Or CSSharedFunctions.CC_IsSlidingDoorTransom(lo_Window) Then
                        bl_HasTeutonicSlidingDoor = True
                    End If
                    If CSSharedFunctions.CC_IsTiltTurn(lo_Window) Then
                        ' A tilt-turn unit counts only when its Hinging answer is something other
                        ' than "S".
                        If CSSharedFunctions.GetQuestionCurrentBackEndValue(lo_Window, "Unit", "Hinging", True, "") <> "S" Then
                            bl_HasTeutonicTiltTurn = True
                        End If
                    End If
                End If
                If lo_Window.SeriesName = "Latitude Series" AndAlso (CSSharedFunctions.CC_IsSlidingDoor(lo_Window) Or CSSharedFunctions.CC_IsSlidingDoorTransom(lo_Window)) Then
                    bl_HasLatitudeSlidingDoors = True
                End If
                If CSSharedFunctions.CC_IsVinyl(lo_Window) Then
                    bl_HasVinyl = True
                End If
                If CSSharedFunctions.CC_IsOWClassic(lo_Window) Then
                    bl_HasOWClassic = True
                End If
                If CSSharedFunctions.CC_IsDoubleSingleHungStudio(lo_Window) Then
                    bl_HasDoubleSingleHungStudio = True
                End If
                If lo_Window.SeriesName = "Forgent Series" Then
                    bl_HasForgent = True
                End If
                If lo_Window.SeriesName = "Vivante Windows and Doors" Then
                    bl_HasVivante = True
                End If
                ' Both Forgent door flags need one of the four door or transom types and an exact
                ' model match. They drive the Spread, Steel and Flush option rules, the Flush
                ' answer rule and the horizontal/vertical factory hides.
                If (CSSharedFunctions.CC_IsFSCExteriorDoor(lo_Window) Or CSSharedFunctions.CC_IsFSCSwingingDoorTransom(lo_Window) Or CSSharedFunctions.CC_IsFSCSlidingDoor(lo_Window) Or CSSharedFunctions.CC_IsFSCSlidingDoorTransom(lo_Window)) AndAlso ls_NonQuickshipModel = "Complementary Forgent - Wood" Then
                    bl_HasForgentWood = True
                End If
                If (CSSharedFunctions.CC_IsFSCExteriorDoor(lo_Window) Or CSSharedFunctions.CC_IsFSCSwingingDoorTransom(lo_Window) Or CSSharedFunctions.CC_IsFSCSlidingDoor(lo_Window) Or CSSharedFunctions.CC_IsFSCSlidingDoorTransom(lo_Window)) AndAlso ls_NonQuickshipModel = "Complementary Forgent - Glastra" Then
                    bl_HasForgentGlastra = True
                End If
                ' Construction type is examined only for tilt-turn units, including transom and
                ' picture forms. The three frame values are mutually exclusive per window, but
                ' different windows can raise different flags.
                If CSSharedFunctions.CC_IsTiltTurn(lo_Window) Or CSSharedFunctions.CC_IsTiltTurnTransom(lo_Window) Or CSSharedFunctions.CC_IsTiltTurnPicture(lo_Window) Then
                    Dim ls_Conctruction_Type As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(lo_Window, "Unit", "Construction Type", True, "")
                    If ls_Conctruction_Type = "Basic Frame" Then
                        bl_HasBasicFrame = True
                    ElseIf ls_Conctruction_Type = "Finished Frame" Then
                        bl_HasFinsihedFrame = True
                    ElseIf ls_Conctruction_Type = "Flush Unit" Then
                        bl_HasFlushUnits = True
                    End If
                    ' Jamb build-up is read from the window's ParentWrapping cast to VSAWrapping,
                    ' not from the window. A build-up containing 6 9/16" marks a deep jamb, which
                    ' combined with flush units narrows options to "Spread Mull".
                    If CSSharedFunctions.GetQuestionCurrentBackEndValue(CType(lo_Window.ParentWrapping, VSAWrapping), "Casing-Jambs-Trim", "Jamb Build-up", True, "").Contains("6 9/16""") Then
                        bl_HasDeepJamb = True
                    End If
                End If
                ' A sash material containing "Steel" anywhere in the group sets bl_HasSteel, which
                ' hides both factory and field mulls unless an earlier branch of the hide chain
                ' applies.
                If CSSharedFunctions.GetQuestionCurrentBackEndValue(lo_Window, "Unit", "Sash Material", True, "").Contains("Steel") Then
                    bl_HasSteel = True
                End If
                If bl_HasForgent Then
                    If CSSharedFunctions.GetQuestionCurrentBackEndValue(lo_Window, "Species-Finish-Color", "Interior Film Frame Color", True, "") = "Midnight" Then
                        bl_HasMidnight = True
                    End If
                End If
            Next
        Next
        ' The second scan looks only at the windowsets on the mull's four sides. A neighbour
        ' counts when its name contains "Swinging Door" but not "Transom"; the Count checks just
        ' skip empty sides.
        bl_HasMull = False
        bl_HasLeftWindows = False
        bl_HasRightWindows = False
        If SourceMull.BottomWindowSets.Count > 0 Then
            For Each lo_Windowset As WeltaRia.Windowset In SourceMull.BottomWindowSets
                If lo_Windowset.Name.Contains("Swinging Door") And Not lo_Windowset.Name.Contains("Transom") Then
                    bl_HasMull = True
                End If
            Next
        End If
        If SourceMull.TopWindowSets.Count > 0 Then
            For Each lo_Windowset As WeltaRia.Windowset In SourceMull.TopWindowSets
                If lo_Windowset.Name.Contains("Swinging Door") And Not lo_Windowset.Name.Contains("Transom") Then
                    bl_HasMull = True
                End If
            Next
        End If

        ' The left and right scans also record which side had the door. The outswing rules need a
        ' door on both sides together with bl_IsDoorSwingingOutwards.
        If SourceMull.LeftWindowSets.Count > 0 Then
            For Each lo_Windowset As WeltaRia.Windowset In SourceMull.LeftWindowSets
                If lo_Windowset.Name.Contains("Swinging Door") And Not lo_Windowset.Name.Contains("Transom") Then
                    bl_HasMull = True
                    bl_HasLeftWindows = True
                End If
            Next
        End If
        If SourceMull.RightWindowSets.Count > 0 Then
            For Each lo_Windowset As WeltaRia.Windowset In SourceMull.RightWindowSets
                If lo_Windowset.Name.Contains("Swinging Door") And Not lo_Windowset.Name.Contains("Transom") Then
                    bl_HasMull = True
                    bl_HasRightWindows = True
                End If
            Next
        End If
        ' The third pass combines each window's door geometry with flags already final from the
        ' first pass (vinyl, Windquest, Teutonic, Forgent Glastra). So a window's effect depends
        ' on the whole group, and bl_HasInternal here is the last window's value.
        bl_HasAllFactoryNawWideLimit = False
        bl_HasVertSpread = False
        bl_HasAllWideLimit = False
        bl_HasTwoNarrowAndOneWideLimit = False
        For Each lo_Windowset As Windowset In SourceWindowGroup.WindowSets
            For Each lo_Window As Window In lo_Windowset.Windows
                Dim bl_IsSlidingDoor As Boolean = CSSharedFunctions.CC_IsSlidingDoor(lo_Window)
                Dim bl_IsSlidingDoorTransom As Boolean = CSSharedFunctions.CC_IsSlidingDoorTransom(lo_Window)
                Dim bl_IsFourWide As Boolean = CSSharedFunctions.CC_IsFourWide(lo_Window)
                Dim bl_IsTiltSlideDoor As Boolean = CSSharedFunctions.CC_IsTiltSlideDoor(lo_Window)
                Dim bl_IsExteriorDoor As Boolean = CSSharedFunctions.CC_IsExteriorDoor(lo_Window)
                Dim bl_IsDoubleSlider As Boolean = CSSharedFunctions.CC_IsDoubleSlider(lo_Window)
                Dim bl_IsTripleSlider As Boolean = CSSharedFunctions.CC_IsTripleSlider(lo_Window)
                ' For example, a four-wide sliding door in a group with no Forgent Glastra door
                ' sets bl_HasAllFactoryNawWideLimit. That flag later hides both horizontal factory
                ' and field mulls.
                If bl_IsSlidingDoor And bl_IsFourWide And Not bl_HasForgentGlastra Then
                    bl_HasAllFactoryNawWideLimit = True
                End If
                ' A vinyl sliding door outside Windquest, for a non-internal user, hides only
                ' horizontal factory mulls. With Windquest present, the next test hides both kinds
                ' in both directions instead.
                If (bl_IsSlidingDoorTransom Or bl_IsSlidingDoor) And bl_HasVinyl And Not bl_HasWindquest And Not bl_HasInternal Then
                    bl_HasAllWideLimit = True
                End If
                If (bl_IsSlidingDoorTransom Or bl_IsSlidingDoor) And bl_HasVinyl And bl_HasWindquest Then
                    bl_HasAllFactoryNawWideLimit = True
                    bl_HasVertSpread = True
                End If
                ' A vinyl double or triple slider sets both wide limits. Horizontal and vertical
                ' factory mulls are then hidden while field mulls stay, unless a stronger flag
                ' wins.
                If bl_HasVinyl And (bl_IsDoubleSlider Or bl_IsTripleSlider) And Not bl_HasInternal Then
                    bl_HasAllWideLimit = True
                    bl_HasTwoNarrowAndOneWideLimit = True
                End If
                ' A Teutonic exterior or tilt-slide door is not tied to the current window's
                ' series here: any such door qualifies once any Teutonic window exists in the
                ' group.
                If (bl_IsExteriorDoor Or bl_IsTiltSlideDoor) And bl_HasTeutonic And Not bl_HasInternal Then
                    bl_HasAllFactoryNawWideLimit = True
                    bl_HasVertSpread = True
                End If
                If bl_HasOWClassic And bl_HasDoubleSingleHungStudio Then
                    bl_HasVertSpread = True
                End If
            Next
        Next

        ' Horizontal and vertical hiding are settled separately, each by the first matching
        ' branch. If no other flag is set, a vinyl double slider for a non-internal user gives
        ' factory hidden and field shown in both directions. The rating, Forgent Glastra and
        ' configuration rules below can still override these settings.
        If SourceWindowset IsNot Nothing Then
            If bl_HasAllFactoryNawWideLimit Or bl_HasTeutopnicBlastLimit Then
                SourceWindowset.HideHorizontalFactoryMull = True
                SourceWindowset.HideHorizontalFieldMull = True
            ElseIf bl_HasAllWideLimit Then
                SourceWindowset.HideHorizontalFactoryMull = True
                SourceWindowset.HideHorizontalFieldMull = False
            ElseIf bl_HasSteel Then
                SourceWindowset.HideHorizontalFactoryMull = True
                SourceWindowset.HideHorizontalFieldMull = True
            Else
                SourceWindowset.HideHorizontalFactoryMull = False
                SourceWindowset.HideHorizontalFieldMull = False
            End If
            If bl_HasVertSpread Or bl_HasTeutopnicBlastLimit Then
                SourceWindowset.HideVerticalFactoryMull = True
                SourceWindowset.HideVerticalFieldMull = True
            ElseIf bl_HasTwoNarrowAndOneWideLimit Then
                SourceWindowset.HideVerticalFactoryMull = True
                SourceWindowset.HideVerticalFieldMull = False
            ElseIf bl_HasSteel Then
                SourceWindowset.HideVerticalFactoryMull = True
                SourceWindowset.HideVerticalFieldMull = True
            Else
                SourceWindowset.HideVerticalFactoryMull = False
                SourceWindowset.HideVerticalFieldMull = False
            End If
        End If
        ' Only the first matching branch applies. Outswing doors on both sides take priority over
        ' classic or frame construction, which take priority over flush units with a deep jamb.
        ' The last branch leaves only "Spread Mull" visible.
        If bl_IsDoorSwingingOutwards And bl_HasLeftWindows And bl_HasRightWindows Then
            If SourceMull.MullOptions IsNot Nothing Then
                For i = 0 To SourceMull.MullOptions.Count - 1
                    If SourceMull.MullOptions(i).BackendName = "Steel Stiffener" Or SourceMull.MullOptions(i).BackendName = "Standard Mull" Then
                        SourceMull.MullOptions(i).Visible = False
                    End If
                Next
            End If
        ElseIf bl_HasClassic Or bl_HasBasicFrame Or bl_HasFinsihedFrame Then
            If SourceMull.MullOptions IsNot Nothing Then
                For i = 0 To SourceMull.MullOptions.Count - 1
                    If SourceMull.MullOptions(i).BackendName = "Spread Mull" Or SourceMull.MullOptions(i).BackendName = "Steel Stiffener" Or SourceMull.MullOptions(i).BackendName = "Spread Mull w/o Filler" Then
                        SourceMull.MullOptions(i).Visible = False
                    End If
                Next
            End If
        ElseIf bl_HasFlushUnits And bl_HasDeepJamb Then
            If SourceMull.MullOptions IsNot Nothing Then
                For i = 0 To SourceMull.MullOptions.Count - 1
                    If SourceMull.MullOptions(i).BackendName <> "Spread Mull" Then
                        SourceMull.MullOptions(i).Visible = False
                    End If
                Next
            End If
        End If
        ' Vinyl rules split three ways. With no Teutonic window, only "Steel Stiffener" is hidden.
        ' With a Teutonic window and no Teutonic sliding door, the grid-dependent hides below
        ' apply. With a Teutonic sliding door, this block hides nothing.
        If bl_HasVinyl Then
            If SourceMull.MullOptions IsNot Nothing Then
                For i = 0 To SourceMull.MullOptions.Count - 1
                    If Not bl_HasTeutonic Then
                        If SourceMull.MullOptions(i).BackendName = "Steel Stiffener" Then
                            SourceMull.MullOptions(i).Visible = False
                        End If
                    ElseIf Not bl_HasTeutonicSlidingDoor Then
                        ' This hide applies only to simple mulls. The grid checks that follow
                        ' apply to every mull type.
                        If SourceMull.MullType = MullTypes.eSimpleMull AndAlso (SourceMull.MullOptions(i).BackendName = "Flush Mull" Or SourceMull.MullOptions(i).BackendName = "H Connector" Or SourceMull.MullOptions(i).BackendName = "V707 Structural Mull") Then
                            SourceMull.MullOptions(i).Visible = False
                        End If
                        ' With a North American grid, the connector, expansion and structural
                        ' options go. "Integral Mull - Reinforced" is hidden only when tilt-turn,
                        ' tilt-slide or exterior-door windows are present.
                        If bl_HasNorthAmericanGrid Then
                            If SourceMull.MullOptions(i).BackendName = "H Connector" Or SourceMull.MullOptions(i).BackendName = "Expansion Joint" Or SourceMull.MullOptions(i).BackendName = "Structural Mull" Then
                                SourceMull.MullOptions(i).Visible = False
                            End If
                            If bl_HasTeutonicTiltTurn Or bl_HasTeutonicTiltSlide Or bl_HasDoors Then
                                If SourceMull.MullOptions(i).BackendName = "Integral Mull - Reinforced" Then
                                    SourceMull.MullOptions(i).Visible = False
                                End If
                            End If
                        Else
                            If SourceMull.MullOptions(i).BackendName = "Flush Mull" Or SourceMull.MullOptions(i).BackendName = "V707 Structural Mull" Then
                                SourceMull.MullOptions(i).Visible = False
                            End If
                            ' Contains("Integral") hides every integral option, including the
                            ' reinforced one the next test also targets.
                            If bl_HasTeutonicExterior AndAlso SourceMull.MullOptions(i).BackendName.Contains("Integral") Then
                                SourceMull.MullOptions(i).Visible = False
                            End If
                            If (bl_HasTeutonicTiltTurn Or bl_HasTeutonicTiltSlide Or bl_HasDoors) AndAlso SourceMull.MullOptions(i).BackendName = "Integral Mull - Reinforced" Then
                                SourceMull.MullOptions(i).Visible = False
                            End If
                        End If
                    End If
                Next
            End If

        End If
        'this functionality will hide narrow till we recive further instructions after flushing out the rules 
        If SourceMull.MullType = MullTypes.eSimpleMull And SourceMull.MullOrientation = MullOrientations.eVertical Then
            If SourceMull.MullOptions IsNot Nothing Then
                For i = 0 To SourceMull.MullOptions.Count - 1
                    If SourceMull.MullOptions(i).BackendName = "Narrow (Mull Post)" Then
                        SourceMull.MullOptions(i).Visible = False
                    End If
                Next
            End If
        End If
        'Narrow Mull Option is not available for the user to select unless it is internal user.
        If SourceMull.MullOptions IsNot Nothing Then
            For i = 0 To SourceMull.MullOptions.Count - 1
                If SourceMull.MullOptions(i).BackendName = "Narrow (Mull Post)" Then
                    If SourceMull.MullOptions(i).Visible = True Then
                        'This code will cause the Narrow option's ToolTip to contain an "Information" icon. It can be hovered over to display extra text information.
                        SourceMull.MullOptions(i).HelpImage = "QA\Milenix\Images\General\InternalIcon.jpg"
                        SourceMull.MullOptions(i).HelpDescription = "Selection only available for authorized Milenix Team Members"
                        If SourceMull.SelectedMullOption IsNot Nothing AndAlso SourceMull.SelectedMullOption IsNot SourceMull.MullOptions(i) AndAlso Not bl_HasInternal Then
                            SourceMull.MullOptions(i).Visible = False
                        End If
                    Else
                        SourceMull.MullOptions(i).HelpImage = "QA\Milenix\Images\General\DefaultImage.gif"
                        SourceMull.MullOptions(i).HelpDescription = ""
                    End If
                End If
            Next
        End If

        ' Only the first matching rating branch applies. The Zone 4 limit hides factory mulls and
        ' leaves only "V707 Structural Mull" on structural mulls. ImpactD, only when a windowset
        ' is given, narrows structural and simple mulls to their reinforced option. "Not Rated"
        ' ratings set both factory hides back to False, undoing the earlier hide chain.
        If bl_HasTeutopnicImpactDZone4Limit Then
            If SourceWindowset IsNot Nothing Then
                SourceWindowset.HideHorizontalFactoryMull = True
                SourceWindowset.HideVerticalFactoryMull = True
            End If
            If SourceMull.MullType = MullTypes.eStructuralMull Then
                If SourceMull.MullOptions IsNot Nothing Then
                    For i = 0 To SourceMull.MullOptions.Count - 1
                        If SourceMull.MullOptions(i).BackendName <> "V707 Structural Mull" Then
                            SourceMull.MullOptions(i).Visible = False
                        End If
                    Next
                End If
            End If
        ElseIf bl_HasImpactD Then
            If SourceWindowset IsNot Nothing Then
                If SourceMull.MullType = MullTypes.eStructuralMull Then
                    If SourceMull.MullOptions IsNot Nothing Then
                        For i = 0 To SourceMull.MullOptions.Count - 1
                            If SourceMull.MullOptions(i).BackendName <> "Reinforced Mull Kit" Then
                                SourceMull.MullOptions(i).Visible = False
                            End If
                        Next
                    End If
                End If
                If SourceMull.MullType = MullTypes.eSimpleMull Then
                    If SourceMull.MullOptions IsNot Nothing Then
                        For i = 0 To SourceMull.MullOptions.Count - 1
                            If SourceMull.MullOptions(i).BackendName <> "Reinforced Mull" Then
                                SourceMull.MullOptions(i).Visible = False
                            End If
                        Next
                    End If
                End If
            End If
        ElseIf bl_HasReplacement Or bl_HasTeutopnicHurricaneZoneLimit Then
            If SourceWindowset IsNot Nothing Then
                SourceWindowset.HideHorizontalFactoryMull = False
                SourceWindowset.HideVerticalFactoryMull = False
            End If
        End If

        ' For Windquest, answer visibility is reset with ShowAllAnswers before this block applies
        ' its own rule. On a simple mull with "Reinforced Mull" selected, rectangular-connector
        ' answers are then hidden.
        If bl_HasWindquest Then
            If SourceWindowset IsNot Nothing Then
                If SourceMull.MullType = MullTypes.eSimpleMull Then
                    If SourceMull.SelectedMullOption IsNot Nothing Then
                        SourceMull.Answers.ShowAllAnswers()
                        For Each lo_Answer As Answer In SourceMull.Answers
                            If SourceMull.SelectedMullOption.BackendName = "Reinforced Mull" AndAlso lo_Answer.BackendName.Contains("Rectangular Connector") Then
                                lo_Answer.Visible = False
                            End If
                        Next
                    End If
                ElseIf SourceMull.MullType = MullTypes.eStructuralMull Then
                    SourceMull.Answers.ShowAllAnswers()
                    ' For a customer-answered structural mull with factory changes, the current
                    ' answer becomes the last answer whose name contains "Kit w/ Rectangular",
                    ' since the loop keeps going after a match.
                    If SourceMull.AnsweredBy = AnsweredBy.eCustomer And bl_HasFactoryChanges Then
                        For Each lo_Answer As Answer In SourceMull.Answers
                            If lo_Answer.BackendName.Contains("Kit w/ Rectangular") Then
                                SourceMull.CurrentAnswer = lo_Answer
                            End If
                        Next
                    End If
                End If
            End If
        End If
        ' bl_IsUserOnDevServer is the last window's value. "Reinforced Flush Mull" is hidden only
        ' when that value is False.
        If bl_HasForgent And Not bl_IsUserOnDevServer Then
            If SourceWindowset IsNot Nothing Then
                If SourceMull.MullOptions IsNot Nothing Then
                    For i = 0 To SourceMull.MullOptions.Count - 1
                        If SourceMull.MullOptions(i).BackendName = "Reinforced Flush Mull" Then
                            SourceMull.MullOptions(i).Visible = False
                        End If
                    Next
                End If
            End If
        End If
        ' Without an impact rating, Forgent hides the "Impact" option. With one, everything except
        ' "Impact" and "Reinforced 1/2"" Mull" is hidden.
        If bl_HasForgent And Not bl_HasImpactMullLimit Then
            If SourceWindowset IsNot Nothing Then
                If SourceMull.MullOptions IsNot Nothing Then
                    For i = 0 To SourceMull.MullOptions.Count - 1
                        If SourceMull.MullOptions(i).BackendName = "Impact" Then
                            SourceMull.MullOptions(i).Visible = False
                        End If
                    Next
                End If
            End If
        ElseIf bl_HasForgent And bl_HasImpactMullLimit Then
            If SourceWindowset IsNot Nothing Then
                If SourceMull.MullOptions IsNot Nothing Then
                    For i = 0 To SourceMull.MullOptions.Count - 1
                        If SourceMull.MullOptions(i).BackendName <> "Impact" And SourceMull.MullOptions(i).BackendName <> "Reinforced 1/2"" Mull" Then
                            SourceMull.MullOptions(i).Visible = False
                        End If
                    Next
                End If
            End If
        End If
        ' This block sets Visible to True directly, which can re-show options hidden earlier,
        ' including by the answer-count baseline. For example, with bl_HasForgent and an impact
        ' rating, the block above hides "Steel Stiffener", and this block shows it again.
        If bl_HasForgentWood Then
            If SourceWindowset IsNot Nothing Then
                If SourceMull.MullOptions IsNot Nothing Then
                    For i = 0 To SourceMull.MullOptions.Count - 1
                        If SourceMull.MullOptions(i).BackendName = "Spread Mull" Then
                            SourceMull.MullOptions(i).Visible = False
                        ElseIf SourceMull.MullOptions(i).BackendName = "Steel Stiffener" Then
                            If bl_HasImpactMullLimit = False Then
                                SourceMull.MullOptions(i).Visible = False
                            Else
                                SourceMull.MullOptions(i).Visible = True
                            End If
                        ElseIf SourceMull.MullOptions(i).BackendName = "Flush Mull" Then
                            SourceMull.MullOptions(i).Visible = True
                        End If
                    Next
                End If
            End If
        End If

        ' The two assignments sit inside the loop over options, so they take effect only when the
        ' mull has at least one option. They override the factory settings chosen by the hide
        ' chain.
        If bl_HasForgentGlastra Then
            If SourceWindowset IsNot Nothing Then
                If SourceMull.MullOptions IsNot Nothing Then
                    For i = 0 To SourceMull.MullOptions.Count - 1
                        SourceWindowset.HideHorizontalFactoryMull = True
                        SourceWindowset.HideVerticalFactoryMull = True
                    Next
                End If
            End If
        End If

        ' Vivante answer rules depend on the selected option. "Reinforced Mull" hides any answer
        ' whose display name contains "Standard", and "Standard Mull" re-shows the answer named
        ' exactly "Standard".
        If bl_HasVivante Then
            If SourceMull.SelectedMullOption IsNot Nothing Then
                For Each lo_Answer As Answer In SourceMull.Answers
                    If SourceMull.SelectedMullOption.BackendName = "Reinforced Mull" And lo_Answer.DisplayName.Contains("Standard") Then
                        lo_Answer.Visible = False

                    ElseIf SourceMull.SelectedMullOption.BackendName = "Standard Mull" And lo_Answer.DisplayName = "Standard" Then
                        lo_Answer.Visible = True
                    End If
                Next
            End If
        End If

        ' With "Flush Mull" selected, "Standard" answers whose FloatValue is not 0.0625 are
        ' hidden. The other branches re-show one exactly named answer for their selected option.
        If bl_HasForgent Or bl_HasForgentGlastra Then
            If SourceMull.SelectedMullOption IsNot Nothing Then
                For Each lo_Answer As Answer In SourceMull.Answers
                    If SourceMull.SelectedMullOption.BackendName = "Flush Mull" And lo_Answer.DisplayName.Contains("Standard") Then
                        If lo_Answer.FloatValue <> 0.0625 Then
                            lo_Answer.Visible = False
                        End If
                    ElseIf SourceMull.SelectedMullOption.BackendName = "Narrow (Mull Post)" And lo_Answer.DisplayName = "Standard" Then
                        lo_Answer.Visible = True
                    ElseIf (SourceMull.SelectedMullOption.BackendName = "Impact" Or SourceMull.SelectedMullOption.BackendName = "V707") And lo_Answer.DisplayName = "1 1/2"" Standard" Then
                        lo_Answer.Visible = True
                    ElseIf SourceMull.SelectedMullOption.BackendName = "Reinforced 1/2"" Mull" And lo_Answer.DisplayName = "1/2"" Standard" Then
                        lo_Answer.Visible = True
                    End If
                Next
            End If
        End If

        ' This hides the 0.0625 "Standard" answer that the block above keeps. When both flags
        ' hold, no answer containing "Standard" stays visible for a flush mull.
        If bl_HasForgentWood Then
            If SourceMull.SelectedMullOption IsNot Nothing Then
                For Each lo_Answer As Answer In SourceMull.Answers
                    If SourceMull.SelectedMullOption.BackendName = "Flush Mull" And lo_Answer.DisplayName.Contains("Standard") Then
                        If lo_Answer.FloatValue = 0.0625 Then
                            lo_Answer.Visible = False
                        End If
                    End If
                Next
            End If
        End If
        ' Only the first windowset's SeriesID is compared, as a string. The empty Case bodies keep
        ' the listed spread answers visible, and any spread answer whose name is not in the list
        ' is hidden. The whole block is skipped when flush units and a deep jamb occur together.
        If SourceWindowGroup.WindowSets(0).SeriesID.ToString() = "27" Or SourceWindowGroup.WindowSets(0).SeriesID.ToString() = "39" Then
            If Not (bl_HasFlushUnits And bl_HasDeepJamb) Then

                If SourceMull.MullType = MullTypes.eSimpleMull Or SourceMull.MullType = MullTypes.eStructuralMull Then
                    If SourceMull.SelectedMullOption IsNot Nothing Then
                        For Each lo_Answer As Answer In SourceMull.Answers
                            If (SourceMull.SelectedMullOption.BackendName = "Spread Mull" Or SourceMull.SelectedMullOption.BackendName = "Spread Mull w/o Filler") And lo_Answer.BackendName.Contains("Spread") Then
                                Select Case lo_Answer.BackendName
                                    Case "1/4"" Spread"
                                    Case "1/2"" Spread"
                                    Case "1"" Spread"
                                    Case "1 1/2"" Spread"
                                    Case "2"" Spread"
                                    Case "2 1/2"" Spread"
                                    Case "3"" Spread"
                                    Case "3 1/2"" Spread"
                                    Case "4"" Spread"
                                    Case "5 1/2"" Spread"
                                    Case "6"" Spread"
                                    Case Else
                                        lo_Answer.Visible = False
                                End Select
                            End If
                        Next
                    End If
                End If
            End If
        End If
        ' When a swinging door borders the mull, spread answers with a FloatValue above 4 are
        ' hidden. A value of exactly 4 stays.
        If SourceWindowGroup.WindowSets(0).SeriesID.ToString() = "28" And bl_HasMull Then
            If SourceMull.MullType = MullTypes.eSimpleMull Or SourceMull.MullType = MullTypes.eStructuralMull Then
                If SourceMull.SelectedMullOption IsNot Nothing Then
                    For Each lo_Answer As Answer In SourceMull.Answers
                        If (SourceMull.SelectedMullOption.BackendName = "Spread Mull" Or SourceMull.SelectedMullOption.BackendName = "Spread Mull w/o Filler") And lo_Answer.BackendName.Contains("Spread") AndAlso lo_Answer.FloatValue > 4 Then
                            lo_Answer.Visible = False

                        End If
                    Next
                End If
            End If
        End If
        ' VB's And binds tighter than Or, so this reads as (outswing and doors on both sides) or a
        ' finished frame. Either way, only spread answers with a FloatValue of exactly 0.25
        ' remain.
        If bl_IsDoorSwingingOutwards And bl_HasLeftWindows And bl_HasRightWindows Or bl_HasFinsihedFrame Then
            If SourceMull.MullType = MullTypes.eSimpleMull Or SourceMull.MullType = MullTypes.eStructuralMull Then
                If SourceMull.SelectedMullOption IsNot Nothing Then
                    For Each lo_Answer As Answer In SourceMull.Answers
                        If (SourceMull.SelectedMullOption.BackendName = "Spread Mull" Or SourceMull.SelectedMullOption.BackendName = "Spread Mull w/o Filler") And lo_Answer.BackendName.Contains("Spread") AndAlso lo_Answer.FloatValue <> 0.25 Then
                            lo_Answer.Visible = False
                        End If
                    Next
                End If
            End If
        End If
        ' Flush units with a deep jamb keep only the spread answer whose FloatValue is 0.28125.
        ' This matches the option rule that left only "Spread Mull".
        If bl_HasFlushUnits And bl_HasDeepJamb Then
            If SourceMull.MullType = MullTypes.eSimpleMull Or SourceMull.MullType = MullTypes.eStructuralMull Then
                If SourceMull.SelectedMullOption IsNot Nothing Then
                    For Each lo_Answer As Answer In SourceMull.Answers
                        If (SourceMull.SelectedMullOption.BackendName = "Spread Mull" Or SourceMull.SelectedMullOption.BackendName = "Spread Mull w/o Filler") And lo_Answer.BackendName.Contains("Spread") AndAlso lo_Answer.FloatValue <> 0.28125 Then
                            lo_Answer.Visible = False
                        End If
                    Next
                End If
            End If
        End If
        ' When a swinging door borders the mull and "Steel Stiffener" is selected, steel answers
        ' naming a 3-1/2" depth are hidden.
        If SourceWindowGroup.WindowSets(0).SeriesID.ToString() = "27" Or SourceWindowGroup.WindowSets(0).SeriesID.ToString() = "28" Then
            If bl_HasMull Then
                If SourceMull.MullType = MullTypes.eSimpleMull Or SourceMull.MullType = MullTypes.eStructuralMull Then
                    If SourceMull.SelectedMullOption IsNot Nothing Then
                        For Each lo_Answer As Answer In SourceMull.Answers
                            If (SourceMull.SelectedMullOption.BackendName = "Steel Stiffener") AndAlso lo_Answer.BackendName.Contains("Steel") AndAlso lo_Answer.BackendName.Contains("3-1/2"" Depth") Then
                                lo_Answer.Visible = False
                            End If
                        Next
                    End If
                End If
            End If
        End If

        ' Grid-outer and narrow configurations hide aligned-with-mull and vertical field mulls.
        ' For a simple mull, they then locate this mull's index in SourceWindowset.mulls to choose
        ' which Standard Vinyl value to apply.
        If SourceWindowset IsNot Nothing Then
            bl_HasGrid = SourceWindowset.ProductConfiguration = ProductConfigurations.eGridOuter
            bl_HasattachNoMullAwayTop = SourceWindowset.ProductConfiguration = ProductConfigurations.eNarrow
            If bl_HasGrid Or bl_HasattachNoMullAwayTop Then
                SourceWindowset.HideAlignedWithMull = True
                SourceWindowset.HideVerticalFieldMull = True
                If SourceMull.MullType = MullTypes.eSimpleMull Then
                    For i As Integer = 0 To SourceWindowset.mulls.Count - 1
                        If SourceMull Is SourceWindowset.mulls(i) Then
                            ' In the grid configuration, every mull takes the first branch. In the
                            ' narrow configuration, only the first and last mulls do. For example,
                            ' with three mulls, indices 0 and 2 get Standard Vinyl 0 and index 1
                            ' gets 0.5; both branches leave only "Standard Mull" visible.
                            If bl_HasGrid OrElse (bl_HasattachNoMullAwayTop And (i = 0 Or i = SourceWindowset.mulls.Count - 1)) Then
                                If SourceMull.MullOptions Is Nothing Then
                                    Exit For
                                End If
                                For j As Integer = 0 To SourceMull.MullOptions.Count - 1
                                    If SourceMull.MullOptions(j).BackendName <> "Standard Mull" Then
                                        SourceMull.MullOptions(j).Visible = False
                                    ElseIf bl_HasVinyl Then
                                        For Each lo_Answer As Answer In SourceMull.Answers
                                            If lo_Answer.BackendName = "Standard Vinyl" Then
                                                ' The answer's FloatValue is rewritten. If that
                                                ' answer is the current one, SourceMull.Value is
                                                ' updated too, so the mull's value matches the new
                                                ' answer value.
                                                lo_Answer.FloatValue = 0
                                                If SourceMull.CurrentAnswer Is lo_Answer Then
                                                    SourceMull.Value = lo_Answer.FloatValue
                                                End If
                                            End If
                                        Next
                                    End If
                                Next
                            Else
                                If SourceMull.MullOptions IsNot Nothing Then
                                    For j As Integer = 0 To SourceMull.MullOptions.Count - 1
                                        If SourceMull.MullOptions(j).BackendName <> "Standard Mull" Then
                                            SourceMull.MullOptions(j).Visible = False
                                        ElseIf SourceMull.MullOptions(j).BackendName = "Standard Mull" Then
                                            If bl_HasVinyl Then
                                                For Each lo_Answer As Answer In SourceMull.Answers
                                                    If lo_Answer.BackendName = "Standard Vinyl" Then
                                                        lo_Answer.FloatValue = 0.5
                                                        If SourceMull.CurrentAnswer Is lo_Answer Then
                                                            SourceMull.Value = lo_Answer.FloatValue
                                                        End If
                                                    End If
                                                Next
                                            End If
                                        End If

                                    Next
                                End If
                            End If
                            ' Leaves the search once this mull has been found in the list, so
                            ' later entries are never compared.
                            Exit For
                        End If
                    Next
                End If
            End If
        End If
        ' Corner detection needs windows on both sides of the mull and looks only at the first
        ' window of each side. A left "Corner Unit Location" of 1 and a right one of 2 mark a
        ' corner.
        If SourceMull.LeftWindows.Count > 0 AndAlso SourceMull.RightWindows.Count > 0 Then
            bl_IsCorner = False
            bl_IsMiteredCorner = False
            bl_IsBoxedCorner = False
            Dim lo_LeftWindow As WeltaRia.AWindow = CType(SourceMull.LeftWindows(0), WeltaRia.AWindow)
            Dim lo_RightWindow As WeltaRia.AWindow = CType(SourceMull.RightWindows(0), WeltaRia.AWindow)
            Dim lo_LeftLocation As WeltaRia.Dimension = lo_LeftWindow.Dimensions("Corner Unit Location")
            Dim lo_RightLocation As WeltaRia.Dimension = lo_RightWindow.Dimensions("Corner Unit Location")
            If lo_LeftLocation.CurrentAnswer IsNot Nothing AndAlso lo_LeftLocation.CurrentAnswer.FloatValue = 1 AndAlso lo_RightLocation.CurrentAnswer IsNot Nothing AndAlso lo_RightLocation.CurrentAnswer.FloatValue = 2 Then
                bl_IsCorner = True
                ' The connection type comes from the left window's parent windowset. "Mitered" is
                ' tested before "Boxed", and aligned-with-mull is hidden on that set only when a
                ' connection answer exists.
                Dim lo_ConnectionType As WeltaRia.Dimension = lo_LeftWindow.ParentWindowset.Dimensions("Corner Connection Type")
                If lo_ConnectionType IsNot Nothing AndAlso lo_ConnectionType.CurrentAnswer IsNot Nothing Then
                    If lo_ConnectionType.CurrentAnswer.BackendName.Contains("Mitered") Then
                        bl_IsMiteredCorner = True
                    ElseIf lo_ConnectionType.CurrentAnswer.BackendName.Contains("Boxed") Then
                        bl_IsBoxedCorner = True
                    End If
                    lo_LeftWindow.ParentWindowset.HideAlignedWithMull = True
                End If
            End If
            For Each lo_MullOption As MullOption In SourceMull.MullOptions
                If lo_MullOption.BackendName <> "Test Option" Then
                    ' "Test Option" is never touched. Without a corner, any option whose name
                    ' contains "Corner" is hidden; a mitered corner keeps only "Mitered Corner"
                    ' and a boxed corner only "Boxed Corner". A corner with neither connection
                    ' type hides nothing here.
                    If (Not bl_IsCorner And lo_MullOption.BackendName.Contains("Corner")) OrElse (bl_IsCorner And bl_IsMiteredCorner And lo_MullOption.BackendName <> "Mitered Corner") OrElse (bl_IsCorner And bl_IsBoxedCorner And lo_MullOption.BackendName <> "Boxed Corner") Then
                        lo_MullOption.Visible = False
                    End If
                End If
            Next
        End If
        Dim lo_MullHelper As New WeltaRia.MullHelper(SourceMull, SourceWindowGroup)
        Dim ls_RunningKey As String = "PK210.MullFiltering_EnsureValid_RunningLibraryCalls"
        ' The PropertyBag key marks that a top-level call is inside EnsureValid(False). If this
        ' method is entered again during that call, or if there is no PropertyBag,
        ' EnsureValid(True) runs instead. Removing the key afterwards lets the next top-level call
        ' take the False path again.
        If DirectCast(Me, WeltaRia.VSAPKLibrary).PropertyBag Is Nothing OrElse DirectCast(Me, WeltaRia.VSAPKLibrary).PropertyBag.ContainsKey(ls_RunningKey) Then
            lo_MullHelper.EnsureValid(True)
        Else
            DirectCast(Me, WeltaRia.VSAPKLibrary).PropertyBag.Add(ls_RunningKey, "True")
            lo_MullHelper.EnsureValid(False)
            DirectCast(Me, WeltaRia.VSAPKLibrary).PropertyBag.Remove(ls_RunningKey)
        End If
        ' The extensible QA hook runs last, after validation, with the same three arguments, so it
        ' sees the visibility left by every rule above.
        MullExtensibleQAFiltering_MullFiltering(SourceWindowGroup, SourceWindowset, SourceMull)

    End Sub
End Class
