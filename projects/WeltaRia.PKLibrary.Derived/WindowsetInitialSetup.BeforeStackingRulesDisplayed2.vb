' Adjusts which mull kinds, mull options and mull answers a new window set offers before its
' stacking rules are shown, starting from the base class defaults. The first window of the group's
' first window set is classified once into Boolean flags, using the CSSharedFunctions predicates
' and back-end question values. The rest of the method runs one block per flag against
' Params.NewWindowSet, Params.NewMull and the options of Params.NewMulls(0). The blocks run in
' order, so a later block can re-hide, re-show or reset what an earlier one set, and the steel
' sash block at the end clears the mull choice after all the others. When blnIsInternal or
' blnIsUserOnDevServer is true, some restrictions are skipped.
Option Explicit On

#Region "Imports statements"
Imports System
Imports System.Collections
Imports System.Collections.Generic
Imports System.ComponentModel
Imports System.Data.OleDb
Imports Microsoft.Win32
Imports System.Drawing
Imports System.Text.Encoding

Imports ZALDETIA.Data
Imports ZALDETIA.ExceptionHandling
Imports ZALDETIA.Language
Imports ZALDETIA.DataLayer
Imports ZALDETIA.Widgetry
Imports ZALDETIA.Notification
Imports ZALDETIA.FileManagerObjects
Imports ZALDETIA.CADInterface
Imports WeltaRia
Imports ZALDETIA.BidInterface
Imports ZALDETIA.Services
Imports System.Windows.Forms
Imports TormeVex
Imports ZALDETIA.ReportManager
#End Region


#Region " ParadigmPlus Namespace "
Partial Public Class WindowsetInitialSetup
    Inherits GeneratedScript_Defaulting

#Region " Class Data Members "


#End Region

#Region " Public Functions "


    ''' <summary>   
    ''' This script will be called before stacking rules are initially applied
    ''' to a window set and give the developer a chance to override any of the
    ''' stacking rule and manuever behavior defaults.
    ''' </summary>
    ''' <example>
    '''   This sample shows how to call the BeforeStackingRulesDisplayed2 function
    '''   of the WindowsetInitialSetup class.
    '''   <code>
    '''     B = New WeltaRia.PKLibrary.WindowsetInitialSetup()
    '''     B.BeforeStackingRulesDisplayed2(Params)
    '''   </code>
    ''' </example>
    ''' <param name="Params">Wrapper class with everything you will need.</param>
    ''' 

    Public Overrides Sub BeforeStackingRulesDisplayed2(ByVal Params As WeltaRia.BeforeStackingRulesDisplayedParameters)
        ' The base defaults are applied first, so every change below overrides them rather than
        ' being overwritten by them.
        MyBase.BeforeStackingRulesDisplayed2(Params)

        ' Each flag starts False and is set only by the classification block below. If the first
        ' window set has no windows, every flag stays False and only the blocks that test no flag
        ' (the narrow mull post rules) still act.
        Dim blnIsInternal As Boolean = False
        Dim blnIsSplitBar707 As Boolean = False
        Dim blnIsSplitBar As Boolean = False
        Dim blnIsVinylCopy4500 As Boolean = False
        Dim blfIsClassicOverwoodSlider As Boolean = False
        Dim blnIs4500FieldMullDoor As Boolean = False
        Dim blnIsWoodCladAndWoodUnit As Boolean = False
        Dim blnIsFinishedFrameJambExtension As Boolean = False
        Dim blnIsClassicOverwood As Boolean = False
        Dim blnIs707Flush As Boolean = False
        Dim blnIs707MiBuildUp As Boolean = False
        Dim blnIsWindquestSplitBar As Boolean = False
        Dim blnIsExterior707 As Boolean = False
        Dim blnIs4500 As Boolean = False
        Dim blnIsForgent As Boolean = False
        Dim blnIsComplementaryWood As Boolean = False
        Dim blnIsComplementaryGlastra As Boolean = False
        Dim blnIsVivante As Boolean = False
        Dim blfIsImpactMissile As Boolean = False
        Dim blnIsBlastMissile As Boolean = False
        Dim blnIsNAWK As Boolean = False
        Dim blnIsOverwoodNarrowPostExteriorDoor As Boolean = False
        Dim blnIsSteelSash As Boolean = False
        Dim blnIsSteel As Boolean = False
        Dim blnIsTiltSlide As Boolean = False
        Dim blnIsTiltTurn As Boolean = False
        Dim blnIsUserOnDevServer As Boolean = False
        Dim blnIsDoubleTripleSlider As Boolean = False

        ' Holds the Performance answer. It is read only inside the classification block, so it is
        ' never used unassigned.
        Dim strResult As String

        ' Only Windows(0) of WindowSets(0) is examined, so the whole group is classified by its
        ' first window. The code assumes at least one window set exists.
        If Params.WindowGroup.WindowSets(0).Windows.Count > 0 Then
            blnIsInternal = CSSharedFunctions.CC_IsInternal(Params.WindowGroup.WindowSets(0).Windows(0))

            blnIsUserOnDevServer = CSSharedFunctions.CC_IsUserOnDevServer(Params.WindowGroup.WindowSets(0).Windows(0))

            blnIs4500 = CSSharedFunctions.CC_Is4500(Params.WindowGroup.WindowSets(0).Windows(0))

            blnIsForgent = CSSharedFunctions.CC_IsForgent(Params.WindowGroup.WindowSets(0).Windows(0))

            blnIsVivante = CSSharedFunctions.CC_IsVivante(Params.WindowGroup.WindowSets(0).Windows(0))

            ' The Blast test comes first in an If/ElseIf, so a value containing both "Blast" and
            ' "Impact Missile" sets only blnIsBlastMissile. That leaves blfIsImpactMissile False
            ' for the Forgent-specific impact rules further down.
            strResult = CSSharedFunctions.GetQuestionCurrentBackEndValue(Params.WindowGroup.WindowSets(0).Windows(0), "Performance", "Performance")
            If strResult.Contains("Blast") Then
                blnIsBlastMissile = True
            ElseIf strResult.Contains("Impact Missile") Then
                blfIsImpactMissile = True
            End If

            ' VB's Or does not short-circuit, so all four door predicates run even when the first
            ' one already matched.
            If (CSSharedFunctions.CC_IsFSCExteriorDoor(Params.WindowGroup.WindowSets(0).Windows(0)) Or _
        CSSharedFunctions.CC_IsFSCSwingingDoorTransom(Params.WindowGroup.WindowSets(0).Windows(0)) Or _
        CSSharedFunctions.CC_IsFSCSlidingDoor(Params.WindowGroup.WindowSets(0).Windows(0)) Or _
        CSSharedFunctions.CC_IsFSCSlidingDoorTransom(Params.WindowGroup.WindowSets(0).Windows(0))) Then

                ' An exact string match on the Model answer, so a model with extra text around
                ' "Complementary Forgent - Wood" does not set the flag.
                If (CSSharedFunctions.GetQuestionCurrentBackEndValue(Params.WindowGroup.WindowSets(0).Windows(0), "Unit", "Model") = "Complementary Forgent - Wood") Then
                    blnIsComplementaryWood = True
                End If
            End If


            ' Uses the same door test as the block above and differs only in the Model value
            ' compared, so at most one of blnIsComplementaryWood and blnIsComplementaryGlastra can
            ' be set.
            If (CSSharedFunctions.CC_IsFSCExteriorDoor(Params.WindowGroup.WindowSets(0).Windows(0)) Or _
CSSharedFunctions.CC_IsFSCSwingingDoorTransom(Params.WindowGroup.WindowSets(0).Windows(0)) Or _
CSSharedFunctions.CC_IsFSCSlidingDoor(Params.WindowGroup.WindowSets(0).Windows(0)) Or _
CSSharedFunctions.CC_IsFSCSlidingDoorTransom(Params.WindowGroup.WindowSets(0).Windows(0))) Then

                If (CSSharedFunctions.GetQuestionCurrentBackEndValue(Params.WindowGroup.WindowSets(0).Windows(0), "Unit", "Model") = "Complementary Forgent - Glastra") Then
                    blnIsComplementaryGlastra = True
                End If
            End If

            ' CC_IsWindquest, CC_Is4500 and CC_IsVinyl are tested in If/ElseIf order, so a window
            ' matching more than one gets only the first branch's flags. Anything matching none
            ' falls to the classic branch.
            If (CSSharedFunctions.CC_IsWindquest(Params.WindowGroup.WindowSets(0).Windows(0))) Then
                If CSSharedFunctions.CC_IsSlidingDoor(Params.WindowGroup.WindowSets(0).Windows(0)) Then
                    ' A Windquest sliding door is always restricted. A Windquest sliding door
                    ' transom is restricted only when the configuration is not Replacement.
                    blnIsWindquestSplitBar = True
                ElseIf CSSharedFunctions.CC_IsSlidingDoorTransom(Params.WindowGroup.WindowSets(0).Windows(0)) Then
                    If Not Params.NewWindowSet.ProductConfiguration = ProductConfigurations.Replacement Then
                        blnIsWindquestSplitBar = True
                    End If
                End If
            ElseIf (CSSharedFunctions.CC_Is4500(Params.WindowGroup.WindowSets(0).Windows(0))) Then
                ' An exterior door, or a patio door base product, marks the set as
                ' blnIsExterior707. A Teutonic entrance door additionally sets blnIsSteel, which
                ' later hides every option whose name contains "Integral".
                If (CSSharedFunctions.CC_IsExteriorDoor(Params.WindowGroup.WindowSets(0).Windows(0))) Then
                    blnIsExterior707 = True
                    If CSSharedFunctions.CC_IsTeutonicEntranceDoor(Params.WindowGroup.WindowSets(0).Windows(0)) Then
                        blnIsSteel = True
                    End If
                ElseIf Params.NewWindowSet.BaseProductType = ProductTypes.PatioDoor Then
                    blnIsExterior707 = True
                End If
                ' The window predicate is tried first and the new set's name second. This lets a
                ' new Tilt-Slide set be flagged even when the first window is not itself a
                ' tilt-slide door.
                If CSSharedFunctions.CC_IsTiltSlideDoor(Params.WindowGroup.WindowSets(0).Windows(0)) Then
                    blnIsExterior707 = True
                    blnIsTiltSlide = True

                ElseIf Params.NewWindowSet.Name.Contains("Tilt-Slide Door") Then
                    blnIsExterior707 = True
                    blnIsTiltSlide = True

                End If
                ' blnIsDoubleTripleSlider exempts the set from the whole 4500 mull-option block
                ' below. As with tilt-slide, it is set from either the window or the new set's
                ' name.
                If CSSharedFunctions.CC_IsSlidingDoor(Params.WindowGroup.WindowSets(0).Windows(0)) Or _
                CSSharedFunctions.CC_IsSlidingDoorTransom(Params.WindowGroup.WindowSets(0).Windows(0)) Then
                    blnIsDoubleTripleSlider = True

                ElseIf Params.NewWindowSet.Name.Contains("Sliding Door") Then
                    blnIsDoubleTripleSlider = True

                End If
                ' A substring match, so any Model answer containing "North American" routes the
                ' 4500 rules to the blnIsNAWK option list instead of the generic one.
                If (CSSharedFunctions.GetQuestionCurrentBackEndValue(Params.WindowGroup.WindowSets(0).Windows(0), "Unit", "Model")).Contains("North American") Then
                    blnIsNAWK = True

                End If
                If (CSSharedFunctions.CC_IsTiltTurn(Params.WindowGroup.WindowSets(0).Windows(0))) Then
                    ' Tilt-turn units count as blnIsTiltTurn only when Hinging is anything other
                    ' than "S".
                    If (CSSharedFunctions.GetQuestionCurrentBackEndValue(Params.WindowGroup.WindowSets(0).Windows(0), "Unit", "Hinging") <> "S") Then
                        blnIsTiltTurn = True
                    End If
                End If


            ElseIf (CSSharedFunctions.CC_IsVinyl(Params.WindowGroup.WindowSets(0).Windows(0))) Then
                If CSSharedFunctions.CC_IsSlidingDoor(Params.WindowGroup.WindowSets(0).Windows(0)) Then
                    ' In this vinyl sliding door branch, a Replacement configuration sets
                    ' blnIsSplitBar707, which later hides factory mulls for non-internal users.
                    ' For a sliding door transom the test is inverted: the flag is set only when
                    ' the configuration is not Replacement.
                    If Params.NewWindowSet.ProductConfiguration = ProductConfigurations.Replacement Then
                        blnIsSplitBar707 = True
                    End If
                    If Not Params.NewWindowSet.ProductConfiguration = ProductConfigurations.Replacement Then
                        blnIsSplitBar = True
                    End If
                ElseIf CSSharedFunctions.CC_IsSlidingDoorTransom(Params.WindowGroup.WindowSets(0).Windows(0)) Then
                    If Not Params.NewWindowSet.ProductConfiguration = ProductConfigurations.Replacement Then
                        blnIsSplitBar707 = True
                    End If
                ElseIf CSSharedFunctions.CC_IsDoubleSlider(Params.WindowGroup.WindowSets(0).Windows(0)) Or _
                 CSSharedFunctions.CC_IsTripleSlider(Params.WindowGroup.WindowSets(0).Windows(0)) Then
                    ' A vinyl double or triple slider is pushed to field mulls by the
                    ' blnIs4500FieldMullDoor block, unless the user is internal.
                    blnIs4500FieldMullDoor = True

                End If
            Else
                ' classic
                If CSSharedFunctions.CC_IsSlidingDoor(Params.WindowGroup.WindowSets(0).Windows(0)) Then
                    ' In the classic branch, a four-wide sliding door is flagged only as
                    ' Replacement. A sliding door transom is flagged only as non-Replacement with
                    ' the "Number of Panels Wide" layout answer equal to "4".
                    If CSSharedFunctions.CC_IsFourWide(Params.WindowGroup.WindowSets(0).Windows(0)) Then
                        If Params.NewWindowSet.ProductConfiguration = ProductConfigurations.Replacement Then
                            blfIsClassicOverwoodSlider = True
                        End If
                    End If
                ElseIf CSSharedFunctions.CC_IsSlidingDoorTransom(Params.WindowGroup.WindowSets(0).Windows(0)) Then
                    If Not Params.NewWindowSet.ProductConfiguration = ProductConfigurations.Replacement Then
                        ' Both the question and its answer are checked for Nothing before
                        ' ToString. The answer is compared as text, so "4" matches but "04" or
                        ' "4.0" do not.
                        If Params.NewWindowSet.LayoutQuestions("Number of Panels Wide") IsNot Nothing AndAlso _
                                 Params.NewWindowSet.LayoutQuestions("Number of Panels Wide").CurrentAnswer IsNot Nothing Then
                            If Params.NewWindowSet.LayoutQuestions("Number of Panels Wide").CurrentAnswer.ToString = "4" Then
                                blfIsClassicOverwoodSlider = True
                            End If
                        End If
                    End If
                End If
                If CSSharedFunctions.CC_IsExteriorDoor(Params.WindowGroup.WindowSets(0).Windows(0)) Then
                    ' Requires an Outswing operation, then either Clad Profile "Yes" or a classic
                    ' unit. The new product type must also be one of the five outswing variants
                    ' listed. Because AndAlso binds after the parenthesised Or groups, both halves
                    ' must hold.
                    If (CSSharedFunctions.GetQuestionCurrentBackEndValue(Params.WindowGroup.WindowSets(0).Windows(0), "Unit", "Operation") = "Outswing") Then
                        If ((CSSharedFunctions.GetQuestionCurrentBackEndValue(Params.WindowGroup.WindowSets(0).Windows(0), "Unit", "Clad Profile") = "Yes") _
                                      Or CSSharedFunctions.CC_IsClassic(Params.WindowGroup.WindowSets(0).Windows(0))) AndAlso (Params.NewWindowSet.ProductType = ProductTypes.Outswing2 _
                                      Or Params.NewWindowSet.ProductType = ProductTypes.Outswing2Transom Or Params.NewWindowSet.ProductType = ProductTypes.OutswingFrench2 _
                                      Or Params.NewWindowSet.ProductType = ProductTypes.OutswingFrench2Transom Or Params.NewWindowSet.ProductType = ProductTypes.Outswing1Transom) _
                                      Then
                            'restrict mulls
                            blnIsWoodCladAndWoodUnit = True
                        End If
                    End If
                End If

                ' Construction Type is read up to three times and matched exactly against
                ' "Finished Frame", "Basic Frame" or "Flush Unit". Each case flags only a
                ' VinylJambExtension product, except the Flush Unit jamb build-up check.
                If CSSharedFunctions.CC_IsTiltTurn(Params.WindowGroup.WindowSets(0).Windows(0)) Or _
                    CSSharedFunctions.CC_IsTiltTurnTransom(Params.WindowGroup.WindowSets(0).Windows(0)) Or _
                    CSSharedFunctions.CC_IsTiltTurnPicture(Params.WindowGroup.WindowSets(0).Windows(0)) Then

                    If CSSharedFunctions.GetQuestionCurrentBackEndValue(Params.WindowGroup.WindowSets(0).Windows(0), "Unit", "Construction Type") = "Finished Frame" Then

                        If Params.NewWindowSet.ProductType = ProductTypes.VinylJambExtension Then
                            blnIsFinishedFrameJambExtension = True
                        End If

                    ElseIf CSSharedFunctions.GetQuestionCurrentBackEndValue(Params.WindowGroup.WindowSets(0).Windows(0), "Unit", "Construction Type") = "Basic Frame" Then

                        If Params.NewWindowSet.ProductType = ProductTypes.VinylJambExtension Then
                            blnIsClassicOverwood = True
                        End If

                    ElseIf CSSharedFunctions.GetQuestionCurrentBackEndValue(Params.WindowGroup.WindowSets(0).Windows(0), "Unit", "Construction Type") = "Flush Unit" Then

                        ' SR12328 (Flush Unit 1-5/16 replacement restricted to all window types (from script)

                        If (Params.NewWindowSet.ProductType = ProductTypes.VinylJambExtension) Then
                            blnIs707Flush = True
                        End If

                        ' The first window's ParentWrapping is cast to VSAWrapping so the jamb
                        ' build-up can be read from the wrapping's own questions rather than the
                        ' window's.
                        Dim vsaWrapping As WeltaRia.VSAWrapping = CType(Params.WindowGroup.WindowSets(0).Windows(0).ParentWrapping, WeltaRia.VSAWrapping)

                        ' blnIs707MiBuildUp takes effect only together with blnIs707Flush. The two
                        ' are set independently here, so the 0.28125 spread rule needs both a
                        ' VinylJambExtension product and a build-up containing 6 9/16".
                        If CSSharedFunctions.GetQuestionCurrentBackEndValue(vsaWrapping, "Casing-Jambs-Trim", "Jamb Build-up").Contains("6 9/16""") Then

                            blnIs707MiBuildUp = True

                        End If
                    End If

                End If

                ' Needs an OW classic window, plus a new set whose product type is OutswingTransom
                ' and whose base type is ScreenDoor. Such a set loses all four mull kinds below.
                If (CSSharedFunctions.CC_IsOWClassic(Params.WindowGroup.WindowSets(0).Windows(0)) AndAlso _
                    (Params.NewWindowSet.ProductType = ProductTypes.OutswingTransom And Params.NewWindowSet.BaseProductType = ProductTypes.ScreenDoor)) Then

                    blnIsOverwoodNarrowPostExteriorDoor = True

                End If

            End If
            ' This runs after the If/ElseIf chain, so it can flag a vinyl window even though the
            ' vinyl branch above already ran. The Not CC_Is4500 test keeps windows that took the
            ' 4500 branch out of it.
            If CSSharedFunctions.CC_IsVinyl(Params.WindowGroup.WindowSets(0).Windows(0)) And Not CSSharedFunctions.CC_Is4500(Params.WindowGroup.WindowSets(0).Windows(0)) Then
                If (CSSharedFunctions.CC_IsExteriorDoor(Params.WindowGroup.WindowSets(0).Windows(0))) Then
                    blnIsVinylCopy4500 = True

                ElseIf (CSSharedFunctions.CC_IsSwingingDoorTransom(Params.WindowGroup.WindowSets(0).Windows(0))) Then
                    blnIsVinylCopy4500 = True
                End If
            End If

            ' Flaw 1272 - 2/10/11
            If CSSharedFunctions.GetQuestionCurrentBackEndValue(Params.WindowGroup.WindowSets(0).Windows(0), "Unit", "Sash Material").Contains("Steel") Then
                blnIsSteelSash = True
            End If

        End If

        ' Replacement products with factory split bar are FIELD only
        If blnIsSplitBar707 Then
            ' Internal users keep factory mulls. Everyone else loses both factory mull kinds. The
            ' current mull is reset to Unknown with no answer and a zero value, while field mulls
            ' stay available.
            If Not blnIsInternal Then
                Params.NewWindowSet.HideHorizontalFactoryMull = True
                Params.NewWindowSet.HideVerticalFactoryMull = True
                Params.NewMull.MullType = MullTypes.Unknown
                Params.NewMull.CurrentAnswer = Nothing
                Params.NewMull.Value = 0
            End If


        End If

        ' Any of these conditions removes all four mull kinds and clears the current mull. The
        ' exterior 707 case is skipped for internal users; the other three apply to everyone.
        If (blnIsWindquestSplitBar Or (blnIsExterior707 And Not blnIsInternal) Or blnIsOverwoodNarrowPostExteriorDoor Or blnIsBlastMissile) Then
            Params.NewWindowSet.HideHorizontalFactoryMull = True
            Params.NewWindowSet.HideHorizontalFieldMull = True
            Params.NewWindowSet.HideVerticalFactoryMull = True
            Params.NewWindowSet.HideVerticalFieldMull = True
            Params.NewMull.MullType = MullTypes.Unknown
            Params.NewMull.CurrentAnswer = Nothing
            Params.NewMull.Value = 0
        End If

        ' And binds before Or, so this reads blnIsVinylCopy4500 Or (blnIs4500FieldMullDoor And Not
        ' blnIsInternal). A vinyl exterior door is forced to field mulls even for internal users.
        If (blnIsVinylCopy4500 Or blnIs4500FieldMullDoor And Not blnIsInternal) Then
            Params.NewWindowSet.HideHorizontalFactoryMull = True
            Params.NewWindowSet.HideVerticalFactoryMull = True
            ' Unlike the other blocks, this sets the mull to Field rather than Unknown, and it
            ' keeps the current answer and value.
            Params.NewMull.MullType = MullTypes.Field

        End If

        ' Only the horizontal mull kinds are hidden, so a classic four-wide slider can still be
        ' mulled vertically before the current mull is cleared.
        If (blfIsClassicOverwoodSlider) Then
            Params.NewWindowSet.HideHorizontalFactoryMull = True
            Params.NewWindowSet.HideHorizontalFieldMull = True
            Params.NewMull.MullType = MullTypes.Unknown
            Params.NewMull.CurrentAnswer = Nothing
            Params.NewMull.Value = 0

        End If

        If (blnIsWoodCladAndWoodUnit) Then
            ' This acts only on a factory or field mull that already has a selected option. A mull
            ' reset to Unknown by an earlier block is left alone.
            If (Params.NewMull.MullType = MullTypes.Factory Or Params.NewMull.MullType = MullTypes.Field) Then
                If Params.NewMull.SelectedMullOption IsNot Nothing Then
                    Dim myMullOption As MullOption
                    ' Every option of the first mull except "Spread Mull" is hidden, and Spread
                    ' Mull becomes the selection. If no option is named "Spread Mull", the
                    ' previous selection stays and the answer loop below matches nothing.
                    For Each myMullOption In Params.NewMulls(0).MullOptions
                        If myMullOption.BackendName <> "Spread Mull" Then ' used for overwood doors
                            myMullOption.Visible = False
                        Else
                            myMullOption.Visible = True
                            Params.NewMull.SelectedMullOption = myMullOption
                        End If
                    Next

                    Dim myMullAnswer As MullAnswer

                    For Each myMullAnswer In Params.NewMull.Answers
                        If Params.NewMull.SelectedMullOption.BackendName = "Spread Mull" And myMullAnswer.BackendName.Contains("Spread") Then
                            ' Among the spread answers, only the 0.25 one stays visible. For
                            ' example, answers of 0.25 and 0.5 leave just 0.25 shown. It becomes
                            ' the current answer only if its mull type equals the mull's type, and
                            ' an answer typed Unknown never becomes current.
                            If myMullAnswer.FloatValue = 0.25 Then
                                myMullAnswer.Visible = True
                                If Not myMullAnswer.mullType = WeltaRia.MullTypes.Unknown Then
                                    If myMullAnswer.mullType = Params.NewMull.MullType Then
                                        Params.NewMull.CurrentAnswer = myMullAnswer
                                    End If
                                End If
                            Else
                                myMullAnswer.Visible = False
                            End If
                        End If
                    Next
                End If
            End If
        End If

        ' Both flags come from the Flush Unit construction branch. Both must be set for the mull
        ' to be limited to a Spread Mull.
        If (blnIs707Flush And blnIs707MiBuildUp) Then
            If (Params.NewMull.MullType = MullTypes.Factory Or Params.NewMull.MullType = MullTypes.Field) Then
                If Params.NewMull.SelectedMullOption IsNot Nothing Then
                    Dim myMullOption As MullOption
                    For Each myMullOption In Params.NewMulls(0).MullOptions
                        If myMullOption.BackendName <> "Spread Mull" Then ' used for overwood doors
                            myMullOption.Visible = False
                        Else
                            myMullOption.Visible = True
                            Params.NewMull.SelectedMullOption = myMullOption
                        End If
                    Next

                    Dim myMullAnswer As MullAnswer

                    For Each myMullAnswer In Params.NewMull.Answers
                        If Params.NewMull.SelectedMullOption.BackendName = "Spread Mull" And myMullAnswer.BackendName.Contains("Spread") Then
                            ' The same spread-only rule as the wood clad block, but the single
                            ' visible answer is 0.28125. Like 0.25, this is exactly representable
                            ' as a Double, so the equality test matches a stored value of that
                            ' size.
                            If myMullAnswer.FloatValue = 0.28125 Then
                                myMullAnswer.Visible = True
                                If Not myMullAnswer.mullType = WeltaRia.MullTypes.Unknown Then
                                    If myMullAnswer.mullType = Params.NewMull.MullType Then
                                        Params.NewMull.CurrentAnswer = myMullAnswer
                                    End If
                                End If
                            Else
                                myMullAnswer.Visible = False
                            End If
                        End If
                    Next
                End If
            End If
        End If

        If (blnIsClassicOverwood Or blnIsFinishedFrameJambExtension) Then
            'Flaw 1211 - Moved these from collapsing_stack to QIS_GreySeeded 1/29/11
            If (Params.NewMull.MullType = MullTypes.Factory) Then
                If (Params.NewMull.SelectedMullOption IsNot Nothing) Then
                    Dim myMullOption As MullOption
                    For Each myMullOption In Params.NewMulls(0).MullOptions
                        If myMullOption.BackendName = "Spread Mull" Then
                            myMullOption.Visible = False
                        End If
                    Next
                End If
            End If
        End If

        'restrict narrow mull post mulles that didn't come from WorkFlow (Milenix Queue Entries, entries form Service Now, etc)
        If Params.NewMull.MullType = MullTypes.Factory And Params.NewMull.MullOrientation = MullOrientations.Vertical Then
            If (Params.NewMull.SelectedMullOption IsNot Nothing) Then
                Dim myMullOption As MullOption
                For Each myMullOption In Params.NewMulls(0).MullOptions
                    If (myMullOption.BackendName = "Narrow (Mull Post)") Then
                        myMullOption.Visible = False
                    End If
                Next
            End If
        End If

        If Params.NewMull.MullOptions IsNot Nothing Then
            ' Runs after the block above, so a Narrow option hidden there is already not Visible
            ' and is skipped. Any Narrow option still visible gets the internal-only help image
            ' and text.
            For counter As Integer = 0 To Params.NewMull.MullOptions.Count - 1 'PRB0041314
                If (Params.NewMull.MullOptions(counter).BackendName = "Narrow (Mull Post)" And Params.NewMull.MullOptions(counter).Visible = True) Then
                    Params.NewMull.MullOptions(counter).HelpImage = "QA\Milenix\Images\General\InternalIcon.jpg"
                    Params.NewMull.MullOptions(counter).HelpDescription = "Selection only available for authorized Milenix Team Members"
                    ' Non-internal users keep the Narrow option only while it is the current
                    ' selection. For example, a non-internal user who has Narrow selected still
                    ' sees it, but one who has another option selected does not.
                    If Params.NewMull.SelectedMullOption IsNot Nothing AndAlso _
                        Params.NewMull.SelectedMullOption IsNot Params.NewMull.MullOptions(counter) AndAlso Not blnIsInternal Then
                        Params.NewMull.MullOptions(counter).Visible = False
                    End If
                End If
            Next
        End If


        ' Flaw 171 - Core Team meeting notes/discussions
        If blnIs4500 And Not blnIsDoubleTripleSlider Then
            If Params.NewMull.MullType = MullTypes.Factory Then
                If (Params.NewMull.SelectedMullOption IsNot Nothing) Then
                    Dim myMullOption As MullOption
                    For Each myMullOption In Params.NewMulls(0).MullOptions
                        If (myMullOption.BackendName = "Flush Mull" Or myMullOption.BackendName = "H Connector" Or myMullOption.BackendName = "V707 Structural Mull") Then
                            myMullOption.Visible = False
                        End If

                    Next
                End If
            End If

            ' NAWK units hide H Connector, Expansion Joint and Structural Mull. Tilt-turn,
            ' tilt-slide and exterior 707 sets also hide "Integral Mull - Reinforced".
            If blnIsNAWK Then
                If (Params.NewMull.SelectedMullOption IsNot Nothing) Then
                    Dim myMullOption As MullOption
                    For Each myMullOption In Params.NewMulls(0).MullOptions
                        If (myMullOption.BackendName = "H Connector" Or myMullOption.BackendName = "Expansion Joint" Or myMullOption.BackendName = "Structural Mull") Then
                            myMullOption.Visible = False
                        End If
                        If (blnIsTiltTurn Or blnIsTiltSlide Or blnIsExterior707) Then
                            If myMullOption.BackendName = "Integral Mull - Reinforced" Then
                                myMullOption.Visible = False
                            End If
                        End If
                    Next
                End If
            Else 'generic 4500 doors
                ' Generic 4500 units hide Flush Mull and V707 Structural Mull. A steel entrance
                ' door hides every option containing "Integral", which already covers the
                ' reinforced integral mull the next test hides.
                If (Params.NewMull.SelectedMullOption IsNot Nothing) Then
                    Dim myMullOption As MullOption
                    For Each myMullOption In Params.NewMulls(0).MullOptions
                        If (myMullOption.BackendName = "Flush Mull" Or myMullOption.BackendName = "V707 Structural Mull") Then
                            myMullOption.Visible = False
                        End If
                        If blnIsSteel AndAlso myMullOption.BackendName.Contains("Integral") Then
                            myMullOption.Visible = False
                        End If
                        If (blnIsTiltTurn Or blnIsTiltSlide Or blnIsExterior707) Then
                            If myMullOption.BackendName = "Integral Mull - Reinforced" Then
                                myMullOption.Visible = False
                            End If
                        End If
                    Next
                End If

            End If
        End If

        '-----------------------------------------------
        'SN SERVICE INCIDENT INC000010167451
        If blnIsForgent And Not blnIsUserOnDevServer Then
            If Params.NewMull.SelectedMullOption IsNot Nothing Then
                Dim myMullOption As MullOption
                For Each myMullOption In Params.NewMulls(0).MullOptions
                    If myMullOption.BackendName = "Reinforced 1/2"" Mull" Then
                        myMullOption.Visible = False

                    End If
                Next
            End If
        End If

        '-----------------------------------------------

        '------------------------------------------------
        'only Forgent Impact doors are allowed to have a 1/2" mull
        If blnIsForgent And Not blfIsImpactMissile Then
            If Params.NewMull.SelectedMullOption IsNot Nothing Then
                Dim myMullOption As MullOption
                For Each myMullOption In Params.NewMulls(0).MullOptions
                    If myMullOption.BackendName = "Impact" Then
                        myMullOption.Visible = False

                    End If
                Next

            End If

        ElseIf blnIsForgent And blfIsImpactMissile Then
            If Params.NewMull.SelectedMullOption IsNot Nothing Then
                Dim myMullOption As MullOption
                For Each myMullOption In Params.NewMulls(0).MullOptions
                    If Not myMullOption.BackendName = "Impact" And Not myMullOption.BackendName = "Reinforced 1/2"" Mull" Then
                        myMullOption.Visible = False

                    End If
                Next

            End If

        End If



        ' Spread Mull is hidden. Steel Stiffener is shown only for impact sets, and this is one of
        ' the few places an option is explicitly made visible again.
        If blnIsComplementaryWood Then
            If Params.NewMull.SelectedMullOption IsNot Nothing Then
                Dim myMullOption As MullOption
                For Each myMullOption In Params.NewMulls(0).MullOptions
                    If myMullOption.BackendName = "Spread Mull" Then
                        myMullOption.Visible = False
                    ElseIf myMullOption.BackendName = "Steel Stiffener" Then
                        If blfIsImpactMissile = False Then
                            myMullOption.Visible = False
                        Else
                            myMullOption.Visible = True
                        End If

                    End If
                Next
            End If
        End If

        ' Glastra sets lose both factory mull kinds, but only when a mull option is already
        ' selected. Field mulls remain.
        If blnIsComplementaryGlastra Then
            If Params.NewMull.SelectedMullOption IsNot Nothing Then

                Params.NewWindowSet.HideHorizontalFactoryMull = True
                Params.NewWindowSet.HideVerticalFactoryMull = True

            End If
        End If

        'FSC 1114
        If blnIsVivante Then

            Dim myMullAnswer As MullAnswer
            ' The answer list is filtered by the selected option's back-end name. With Reinforced
            ' Mull, answers containing "Standard" are hidden. With Standard Mull, they are shown,
            ' and the last one whose mull type matches becomes current.
            If (Params.NewMull.MullType = MullTypes.Factory Or Params.NewMull.MullType = MullTypes.Field) _
                AndAlso Params.NewMull.SelectedMullOption IsNot Nothing Then

                For Each myMullAnswer In Params.NewMull.Answers
                    If Params.NewMull.SelectedMullOption.BackendName = "Reinforced Mull" And myMullAnswer.BackendName.Contains("Standard") Then
                        myMullAnswer.Visible = False
                    ElseIf Params.NewMull.SelectedMullOption.BackendName = "Standard Mull" And myMullAnswer.BackendName.Contains("Standard") Then
                        myMullAnswer.Visible = True
                        If (Not myMullAnswer.mullType = WeltaRia.MullTypes.Unknown) Then
                            If myMullAnswer.mullType = Params.NewMull.MullType Then
                                Params.NewMull.CurrentAnswer = myMullAnswer
                            End If
                        End If
                    End If
                Next
            End If
        End If


        ' Forgent answers are matched by DisplayName rather than BackendName, and each branch
        ' depends on the selected option. For any option the branches do not name, the answers are
        ' left unchanged.
        If blnIsForgent Then

            Dim myMullAnswer As MullAnswer
            If (Params.NewMull.MullType = MullTypes.Factory Or Params.NewMull.MullType = MullTypes.Field) _
                AndAlso Params.NewMull.SelectedMullOption IsNot Nothing Then

                For Each myMullAnswer In Params.NewMull.Answers

                    ' With Flush Mull, a Standard answer of exactly 0.0625 keeps its visibility
                    ' and every other Standard answer is hidden. None is made current here.
                    If Params.NewMull.SelectedMullOption.BackendName = "Flush Mull" And myMullAnswer.DisplayName.Contains("Standard") Then
                        If myMullAnswer.FloatValue = 0.0625 Then

                        Else
                            myMullAnswer.Visible = False
                        End If
                    Else

                        ' With Narrow (Mull Post), every Standard answer is shown. The last one
                        ' whose mull type equals the mull's type becomes the current answer.
                        If Params.NewMull.SelectedMullOption.BackendName = "Narrow (Mull Post)" And myMullAnswer.DisplayName.Contains("Standard") Then
                            myMullAnswer.Visible = True
                            If (Not myMullAnswer.mullType = WeltaRia.MullTypes.Unknown) Then
                                If myMullAnswer.mullType = Params.NewMull.MullType Then
                                    Params.NewMull.CurrentAnswer = myMullAnswer
                                End If
                            End If
                        Else
                            ' With Impact or V707, only the answer displayed exactly as 1 1/2"
                            ' Standard is shown and made current. The other answers keep whatever
                            ' visibility they already had.
                            If (Params.NewMull.SelectedMullOption.BackendName = "Impact" Or Params.NewMull.SelectedMullOption.BackendName = "V707") And myMullAnswer.DisplayName = "1 1/2"" Standard" Then
                                myMullAnswer.Visible = True
                                If (Not myMullAnswer.mullType = WeltaRia.MullTypes.Unknown) Then
                                    If myMullAnswer.mullType = Params.NewMull.MullType Then
                                        Params.NewMull.CurrentAnswer = myMullAnswer
                                    End If
                                End If
                            Else
                                ' With Reinforced 1/2" Mull, the answer displayed exactly as 1/2"
                                ' Standard is shown and made current when its mull type matches.
                                If Params.NewMull.SelectedMullOption.BackendName = "Reinforced 1/2"" Mull" And myMullAnswer.DisplayName = "1/2"" Standard" Then
                                    myMullAnswer.Visible = True
                                    If (Not myMullAnswer.mullType = WeltaRia.MullTypes.Unknown) Then
                                        If myMullAnswer.mullType = Params.NewMull.MullType Then
                                            Params.NewMull.CurrentAnswer = myMullAnswer
                                        End If
                                    End If
                                End If
                            End If

                        End If

                    End If
                Next
            End If
        End If


        ' As the last block, this overrides every earlier choice. A steel sash set loses all four
        ' mull kinds, and the current mull is reset to Unknown with no answer and a zero value.
        If blnIsSteelSash Then
            Params.NewWindowSet.HideHorizontalFactoryMull = True
            Params.NewWindowSet.HideHorizontalFieldMull = True
            Params.NewWindowSet.HideVerticalFactoryMull = True
            Params.NewWindowSet.HideVerticalFieldMull = True
            Params.NewMull.MullType = MullTypes.Unknown
            Params.NewMull.CurrentAnswer = Nothing
            Params.NewMull.Value = 0
        End If

    End Sub

#End Region

#Region " Private and Protected Functions "

#End Region


End Class ' End WindowsetInitialSetup
#End Region
