' Runs a long series of species, finish, color and hardware checks over every unit in a job and
' turns each finding into a limitation message. A single private routine walks common.Windows once
' per check, reading answers through GetQuestionCurrentBackEndValue and classifying units with the
' CC_ helpers. Most checks reset a shared Boolean, let any qualifying unit set it, and after the
' loop add one soft, hard or manufacturer-note limitation through the AddWindowLimitation_
' helpers. Messages are therefore added in the same order as the checks. Several checks are
' decided by the first unit alone, through SeriesName, strUnitType or a CC_ test on Windows(0).
' The last check instead adds a separate hard limitation for each matching custom color question
' on each unit.
Imports ZALDETIA.BLL
Imports ZALDETIA.Components
Imports ZALDETIA.DataLayer
Imports ZALDETIA.Components.Visualization
Imports ZALDETIA.Utilities
Imports WeltaRia

Partial Public Class CalcLimitations
    Inherits GeneratedScript_CalcLimitations

#Region "CalculateLimitations_SpeciesFinishColor"

    ''' <summary>
    ''' Checks run strictly in sequence and share the local flags declared below, so a check that is
    ''' moved must take its flag resets with it. Windows(0) is read before any loop, so at least one
    ''' unit is assumed in common.Windows.
    ''' </summary>
    Private Sub CalculateLimitations_SpeciesFinishColor(ByVal common As VSACommon, ByRef strOverrideSize As String)

        ' Later checks reuse these six flags for conditions of their own. HardMsg records screen
        ' mismatches, Bronze film and custom colors, and ExtensionJambStainFinish serves both as
        ' an already-added guard and as a sash-coating marker, so each check resets whatever it
        ' relies on before its loop.
        Dim DifferentSpecies As Boolean = False
        Dim PrintedWithin As Boolean = False
        Dim EorM As Boolean = False
        Dim HardMsg As Boolean = False
        Dim ExtensionJambStainFinish As Boolean = False
        Dim ClayRusticAdded As Boolean = False

        ' SeriesName comes from the first unit only and stands for the whole job afterwards, so
        ' the series tests in checks 1605 through 1903 compare this one value rather than each
        ' unit's own series.
        Dim SeriesName As String = common.Windows.Item(0).SeriesName.ToString
        ' strUnitType is likewise taken from the first unit, and the unit-type tests in checks
        ' 1110 and 1801 apply it to every unit in the job.
        Dim strUnitType As String = GetQuestionCurrentBackEndValue(common.Windows(0), "Unit", "Unit Type", True)

        '0501 - Verify that the species on the original frame and the extension jamb are matching
        '*************************************************************************************************************
        DifferentSpecies = False
        ' Only units whose Model answer equals the one value tested here take part. The loop
        ' leaves at the first mismatch because a single soft note covers the whole job.
        For K As Integer = 0 To common.Windows.Count - 1
            Dim strModelSel As String = GetQuestionCurrentBackEndValue(common.Windows(K), "Unit", "Model", True)

            'Extension Jamb match Frame Species
            If strModelSel = "Craftsman" Then
                Dim strFrameSpecies As String = GetQuestionCurrentBackEndValue(common.Windows(K), "Species-Finish-Color", "Frame Species", True)
                Dim strExtSpecies As String = GetQuestionCurrentBackEndValue(common.Windows(K), "Species-Finish-Color", "Extension Jamb Species", True)

                ' An empty answer on either side skips the unit, so a missing jamb species never
                ' counts as a mismatch. For example, Pine against Oak sets the flag, while Pine
                ' against an empty answer does not.
                If strFrameSpecies <> "" And strExtSpecies <> "" Then
                    If strFrameSpecies <> strExtSpecies Then
                        DifferentSpecies = True
                        Exit For
                    End If
                End If
            End If
        Next

        If DifferentSpecies = True Then
            AddWindowLimitation_Soft("Note: The Frame Species and Extension Jamb Species do not match.  Please confirm the selections.", common)
        End If

        '3.) New Laminate Colors as of 2014
        '*************************************************************************************************************
        PrintedWithin = False
        ' Unlike the checks gated on Windows(0), this loop tests CC_IsVinyl on each unit, so a
        ' mixed job is judged unit by unit. It stops at the first unit that qualifies.
        For J As Integer = 0 To common.Windows.Count - 1

            If CC_IsVinyl(common.Windows(J)) = True Then

                Dim strUnitTypeSelected As String = GetQuestionCurrentBackEndValue(common.Windows(J), "Unit", "Unit Type", True)
                Dim strReplacementSelected As String = GetQuestionCurrentBackEndValue(common.Windows(J), "Unit", "Replacement Item", True)

                ' A unit qualifies when its Unit Type is filled and is neither Complete Unit nor
                ' Mull Kit, or when its Replacement Item is filled and is not the
                ' field-service-only answer. For example, Unit Type Sash Only qualifies at once,
                ' Complete Unit with an empty Replacement Item does not, and empty answers on both
                ' never qualify.
                If (strUnitTypeSelected <> "Complete Unit" And strUnitTypeSelected <> "Mull Kit" And strUnitTypeSelected <> "") Or _
               (strReplacementSelected <> "No Parts, Field Service Only" And strReplacementSelected <> "") Then

                    'Option compared to Interior Finish Color if Interior Finish = Interior Laminate
                    Dim InteriorLaminate As Boolean = (GetQuestionCurrentBackEndValue(common.Windows(J), "Species-Finish-Color", "Interior Finish", True) = "Interior Laminate")

                    '3.A - Laminate colors changed in 2014
                    If InteriorLaminate = True Or GetQuestionCurrentBackEndValue(common.Windows(J), "Species-Finish-Color", "Screen Color", True).Contains("Laminate") Then

                        ' The defaults give 9999 * 100 + 99 = 999999, which is never below the
                        ' cutoff. A unit without a Unit group, without the year or month question,
                        ' or without a current answer therefore never raises the laminate note.
                        Dim intMonth As Single = 99
                        Dim intYear As Single = 9999

                        ' Each level (group, question, current answer) is tested for Nothing
                        ' before the next is dereferenced, and year and month are read
                        ' independently. A known year with an unknown month keeps month at 99:
                        ' year 2013 gives 201399 and still triggers, while year 2014 gives 201499
                        ' and does not.
                        If Not common.Windows(J).QuestionGroups("Unit") Is Nothing Then
                            If Not common.Windows(J).QuestionGroups("Unit").Questions("Year Produced") Is Nothing Then
                                If Not common.Windows(J).QuestionGroups("Unit").Questions("Year Produced").CurrentAnswer Is Nothing Then
                                    intYear = common.Windows(J).QuestionGroups("Unit").Questions("Year Produced").CurrentAnswer.FloatValue
                                End If
                            End If
                            If Not common.Windows(J).QuestionGroups("Unit").Questions("Month Produced") Is Nothing Then
                                If Not common.Windows(J).QuestionGroups("Unit").Questions("Month Produced").CurrentAnswer Is Nothing Then
                                    intMonth = common.Windows(J).QuestionGroups("Unit").Questions("Month Produced").CurrentAnswer.FloatValue
                                End If
                            End If
                        End If

                        ' Year and month are packed as year * 100 + month so that one comparison
                        ' orders them. Year 2013, month 9 gives 201309, which is below 201406 and
                        ' sets the flag; year 2014, month 6 gives exactly 201406 and does not, so
                        ' only units produced before June 2014 count.
                        If intYear * 100 + intMonth < 201406 Then
                            PrintedWithin = True
                            Exit For
                        End If
                    End If
                End If
            End If
        Next

        If PrintedWithin = True Then
            AddWindowLimitation_ManufacturerNote("Laminate colors were changed 06/2014.  Only current laminate colors are available and do not match laminate colors prior to 06/2014.  Please contact Milenix Customer Service for futher information.", common)
        End If

        '0503 - Minimum Side Requirement for Members Knocked Down
        '*************************************************************************************************************
        PrintedWithin = False
        ' This check, and check 0508 below, run only when the first unit is vinyl. The loop then
        ' tests every unit without checking vinyl again.
        If CC_IsVinyl(common.Windows(0)) = True Then
            For J As Integer = 0 To common.Windows.Count - 1
                Dim IsSlidingDoor As Boolean
                IsSlidingDoor = CC_IsSlidingDoor(common.Windows(J))

                Dim strFrameAssembly As String = GetQuestionCurrentBackEndValue(common.Windows(J), "Unit", "Frame Assembly", True)
                Dim strExteriorCoating As String = GetQuestionCurrentBackEndValue(common.Windows(J), "Species-Finish-Color", "Exterior Coating", True)

                ' All three conditions must hold on the same unit: it is a sliding door, its Frame
                ' Assembly answer contains the knocked-down phrase anywhere in its text, and
                ' Exterior Coating is exactly Yes. The first such unit is enough for the hard
                ' limitation.
                If IsSlidingDoor = True And strFrameAssembly.Contains("Frame Knocked Down") And strExteriorCoating = "Yes" Then
                    PrintedWithin = True
                    Exit For
                End If
            Next
        End If

        If PrintedWithin = True Then
            AddWindowLimitation_Hard("Frame Assembly must be Set Up if Exterior Coating is taken.", common)
        End If

        '0508 - Exterior Coating requires a Color selection
        '*************************************************************************************************************
        PrintedWithin = False

        ' intECC counts the usable coating colors of one unit. It is reset to 0 whenever a unit
        ' has coating Yes, so counts never carry over between units, while PrintedWithin stays set
        ' once any unit fails.
        Dim intECC As Integer = 0
        If CC_IsVinyl(common.Windows(0)) = True Then

            For J As Integer = 0 To common.Windows.Count - 1
                Dim strEccFrameColor As String = GetQuestionCurrentBackEndValue(common.Windows(J), "Species-Finish-Color", "Exterior Coating Frame Color", True)
                Dim strEccSashColor As String = GetQuestionCurrentBackEndValue(common.Windows(J), "Species-Finish-Color", "Exterior Coating Sash Color", True)
                Dim strEccCasingAccColor As String = GetQuestionCurrentBackEndValue(common.Windows(J), "Species-Finish-Color", "Exterior Coating Casing/Accessories Color", True)
                Dim strEccDLBarColor As String = GetQuestionCurrentBackEndValue(common.Windows(J), "Species-Finish-Color", "Exterior Coating Divided Lite Bar Color", True)
                Dim strExteriorCoating As String = GetQuestionCurrentBackEndValue(common.Windows(J), "Species-Finish-Color", "Exterior Coating", True)
                If strExteriorCoating = "Yes" Then
                    intECC = 0

                    ' A color counts only when it is filled and not None. For example, frame None
                    ' with the other three empty scores 0 from these four tests, and frame None
                    ' plus sash White scores 1 and passes.
                    If strEccFrameColor <> "None" And strEccFrameColor <> "" Then
                        intECC += 1
                    End If
                    If strEccSashColor <> "None" And strEccSashColor <> "" Then
                        intECC += 1
                    End If
                    If strEccCasingAccColor <> "None" And strEccCasingAccColor <> "" Then
                        intECC += 1
                    End If
                    If strEccDLBarColor <> "None" And strEccDLBarColor <> "" Then
                        intECC += 1
                    End If
                    ' When all four color answers are empty the unit is still counted as passing.
                    ' The limitation therefore fires only when at least one color question has an
                    ' answer and every answered one is None.
                    If strEccFrameColor = "" And strEccSashColor = "" And strEccCasingAccColor = "" And strEccDLBarColor = "" Then
                        intECC += 1
                    End If
                    If intECC = 0 Then
                        PrintedWithin = True
                    End If
                End If
            Next


        End If

        If PrintedWithin = True Then
            AddWindowLimitation_Hard("Must choose an Exterior Coating Color.", common)
        End If

        '0515 - Heritage Sterling DH SH unfinished frames
        '*************************************************************************************************************
        'Heritage Sterling DH SH Bays unfinished frames
        PrintedWithin = False
        ' Every unit is tested with no early exit, but the result is still one note once any unit
        ' matches. A unit must pass the first classifier test and be one of the four hung or
        ' hung-bay shapes, then match both the model value and the Unfinished exterior finish
        ' type.
        For J As Integer = 0 To common.Windows.Count - 1
            If CC_IsHeritage(common.Windows(J)) = True Then
                If CC_IsDoubleHung(common.Windows(J)) = True Or CC_IsSingleHung(common.Windows(J)) = True _
                Or CC_IsDoubleHungBay(common.Windows(J)) = True Or CC_IsSingleHungBay(common.Windows(J)) = True Then

                    'Get Question Values
                    Dim strModel As String = GetQuestionCurrentBackEndValue(common.Windows(J), "Unit", "Model", True)
                    Dim strExtFinishType As String = GetQuestionCurrentBackEndValue(common.Windows(J), "Species-Finish-Color", "Exterior Finish Type", True)

                    If strModel = "Sterling" And strExtFinishType = "Unfinished" Then
                        PrintedWithin = True
                    End If
                End If
            End If
        Next

        If PrintedWithin = True Then
            AddWindowLimitation_ManufacturerNote("Heritage Sterling DH/SH units ordered with no exterior finish will have exposed aluminum components.  The aluminum components will be primed to accept a complimentry color.", common)
        End If

        '0517 - Invalid Interior Finish
        '*************************************************************************************************************
        PrintedWithin = False
        For J As Integer = 0 To common.Windows.Count - 1
            ' Vinyl units and the four door and transom kinds tested by the CC_IsFSC helpers are
            ' left out. Any other unit with Interior Paint on either the frame finish or the sash
            ' finish sets the flag.
            If CC_IsVinyl(common.Windows(J)) = False And CC_IsFSCExteriorDoor(common.Windows(J)) = False And CC_IsFSCSlidingDoor(common.Windows(J)) = False _
             And CC_IsFSCSwingingDoorTransom(common.Windows(J)) = False And CC_IsFSCSlidingDoorTransom(common.Windows(J)) = False Then


                'Get Question Values
                Dim strIntFrameFinish As String = GetQuestionCurrentBackEndValue(common.Windows(J), "Species-Finish-Color", "Interior Frame Finish", True)
                Dim strIntSashFinish As String = GetQuestionCurrentBackEndValue(common.Windows(J), "Species-Finish-Color", "Interior Sash Finish", True)

                If strIntFrameFinish = "Interior Paint" Or strIntSashFinish = "Interior Paint" Then
                    PrintedWithin = True
                End If
            End If
        Next

        If PrintedWithin = True Then
            AddWindowLimitation_ManufacturerNote("Selected Interior Paint is a one coat finish and grain will be seen.  A two coat finish can be taken by selecting Colored Prefinish.", common)
        End If


        '0519 - Option compared to Extension Jamb Species is Finished by Milenix
        '*************************************************************************************************************
        PrintedWithin = False
        ' In checks 0519, 0520 and 0521, ExtensionJambStainFinish means a note has already been
        ' added in the current check. It is reset before each loop so that each of the three
        ' checks can add its own note.
        ExtensionJambStainFinish = False

        For J As Integer = 0 To common.Windows.Count - 1
            ' strCMWrapper is declared inside the loop and starts empty for each unit, so a
            ' recommendation found on one unit never carries into the next.
            Dim strCMWrapper As String = ""
            If CC_IsVinyl(common.Windows(J)) = True Then

                'Get Question Values
                Dim strExtJambSpecies As String = GetQuestionCurrentBackEndValue(common.Windows(J), "Species-Finish-Color", "Extension Jamb Species", True)
                Dim strExtJambFinish As String = GetQuestionCurrentBackEndValue(common.Windows(J), "Species-Finish-Color", "Extension Jamb Finish", True)
                Dim strInteriorColor As String = GetQuestionCurrentBackEndValue(common.Windows(J), "Species-Finish-Color", "Interior Color", True)

                ' The painted or primed test is tried first, and the laminate test runs only when
                ' the jamb finish is neither painted nor primed. A unit matching both therefore
                ' gets only the pine recommendation, and an empty jamb species suppresses both
                ' recommendations.
                If strExtJambFinish.Contains("Painted") Or strExtJambFinish = "Primed" Then
                    If strExtJambSpecies <> "" And strExtJambSpecies <> "Pine" Then
                        strCMWrapper = "Milenix recommends Pine Extension Jambs when Primed/Painted"
                    End If
                    'More Laminate Colors Added
                ElseIf strInteriorColor = "Natural Cherry Laminate" Or strInteriorColor = "Dark Oak Laminate" Or _
                    strInteriorColor = "Natural Oak Laminate" Then
                    If strExtJambSpecies <> "" And strExtJambSpecies <> "Oak" Then
                        strCMWrapper = "Milenix recommends Oak Extension Jambs to match the wood grain appearence of the selected laminate."
                    End If
                End If

            End If

            If strCMWrapper <> "" Then
                PrintedWithin = True
            End If

            ' PrintedWithin stays True once set, and the guard turns True with the first note, so
            ' only the first unit's recommendation is ever added. For example, unit 0 needing the
            ' pine text and unit 2 needing the oak text produce only the pine note.
            If PrintedWithin = True And ExtensionJambStainFinish = False Then
                ExtensionJambStainFinish = True
                AddWindowLimitation_ManufacturerNote(strCMWrapper, common)
            End If
        Next


        '0520 - Option compared to Interior Casing is Finished by Milenix
        '*************************************************************************************************************
        PrintedWithin = False
        ' This check repeats the 0519 pattern for interior casing and accessories: per-unit text,
        ' the painted or primed branch taking precedence over the laminate branch, and one note
        ' for the first unit that needs one.
        ExtensionJambStainFinish = False

        For J As Integer = 0 To common.Windows.Count - 1
            Dim strCMWrapper As String = ""
            If CC_IsVinyl(common.Windows(J)) = True Then

                Dim strIntCasAccSpecies_M As String = GetQuestionCurrentBackEndValue(common.Windows(J), "Species-Finish-Color", "Interior Casing/Accessories Species", True)
                Dim strIntCasAccFinish_N As String = GetQuestionCurrentBackEndValue(common.Windows(J), "Species-Finish-Color", "Interior Casing/Accessories Finish", True)
                Dim strInteriorColor As String = GetQuestionCurrentBackEndValue(common.Windows(J), "Species-Finish-Color", "Interior Color", True)

                If strIntCasAccFinish_N.Contains("Painted") Or strIntCasAccFinish_N = "Primed" Then
                    If strIntCasAccSpecies_M <> "" And strIntCasAccSpecies_M <> "Pine" Then
                        strCMWrapper = "Milenix recommends Pine Interior Casing when Primed/Painted"
                    End If
                    'More laminates added
                ElseIf strInteriorColor = "Natural Cherry Laminate" Or strInteriorColor = "Dark Oak Laminate" Or _
                    strInteriorColor = "Natural Oak Laminate" Then

                    If strIntCasAccSpecies_M <> "" And strIntCasAccSpecies_M <> "Oak" Then
                        strCMWrapper = "Milenix recommends Oak Interior Casing to match the wood grain appearence of the selected laminate."
                    End If
                End If

            End If

            If strCMWrapper <> "" Then
                PrintedWithin = True
            End If

            If PrintedWithin = True And ExtensionJambStainFinish = False Then
                ExtensionJambStainFinish = True
                AddWindowLimitation_ManufacturerNote(strCMWrapper, common)
            End If
        Next

        '0521 - Grids applied in airspace is a wood grille with 3/4" profile or less and the interior color option selected is laminate color option
        '*************************************************************************************************************
        'In order for a wood grille to be in airspace, it has to be set up as a true divided lite.
        PrintedWithin = False
        ' The same once-only pattern applies again to bars in the airspace, and only vinyl units
        ' with the Dark Oak Laminate interior color are considered.
        ExtensionJambStainFinish = False

        For J As Integer = 0 To common.Windows.Count - 1
            Dim strCMWrapper As String = ""
            If CC_IsVinyl(common.Windows(J)) = True Then

                'Get Question Values
                Dim strInteriorColor As String = GetQuestionCurrentBackEndValue(common.Windows(J), "Species-Finish-Color", "Interior Color", True)
                ' Bar Size is read through a different GetQuestionCurrentBackEndValue overload,
                ' which takes the unit's Grilleapp question itself instead of a group name and a
                ' question name.
                Dim strBarsAirSpacing As String = GetQuestionCurrentBackEndValue(common.Windows(J).Grilleapp.Questions("Bar Size"), True)

                ' Both values must match exactly. The doubled quote in the literal stands for a
                ' single inch mark in the compared text.
                If strInteriorColor = "Dark Oak Laminate" And strBarsAirSpacing = "3/4"" Profile Bi-Color" Then

                    'Get Question Values
                    Dim strIntArSpCl_O As String = GetQuestionCurrentBackEndValue(common.Windows(J), "Species-Finish-Color", "Grids In Airspace Bar Color", True)

                    ' Any bar color whose text lacks Amber triggers the recommendation. This
                    ' includes an empty answer, because an empty string does not contain Amber.
                    If strIntArSpCl_O.Contains("Amber") = False Then
                        strCMWrapper = "Milenix recommends Amber (Dark) Oak bars in glass to match the wood grain appearence of the Dark Oak Laminate."
                    End If
                End If

            End If

            If strCMWrapper <> "" Then
                PrintedWithin = True
            End If

            If PrintedWithin = True And ExtensionJambStainFinish = False Then
                ExtensionJambStainFinish = True
                AddWindowLimitation_ManufacturerNote(strCMWrapper, common)
            End If
        Next


        '1101 - Sash Material is Wood, Exterior Sash Finish is K-Kron2, Panel Style is Raised and Panel Profile is not All Glass
        '*************************************************************************************************************
        PrintedWithin = False

        For J As Integer = 0 To common.Windows.Count - 1
            ' bln1105 is True only for the five vinyl door product types listed here. These are
            ' compared on ProductType directly rather than through a CC_ helper.
            Dim bln1105 As Boolean = (common.Windows(J).ProductType = ProductTypes.VinylBayDoor _
                    Or common.Windows(J).ProductType = ProductTypes.VinylTransomBayDoor _
                            Or common.Windows(J).ProductType = ProductTypes.VinylSlidingDoor _
                                Or common.Windows(J).ProductType = ProductTypes.VinylTransomSlidingDoor _
                                    Or common.Windows(J).ProductType = ProductTypes.VinylServiceDoor)

            If bln1105 And True Then

                ' The unit must meet four conditions: Wood sash material, a Panel Style containing
                ' Panel, an exterior sash finish of either of the two named finishes, and a Panel
                ' Profile other than All Glass. The first unit that meets all four ends the loop
                ' and yields one warranty note.
                Dim strSashMaterial As String = GetQuestionCurrentBackEndValue(common.Windows(J), "Unit", "Sash Material", True)
                Dim strUnitPanelStyle As String = GetQuestionCurrentBackEndValue(common.Windows(J), "Unit", "Panel Style", True)
                Dim strExtSashFinish As String = GetQuestionCurrentBackEndValue(common.Windows(J), "Species-Finish-Color", "Exterior Sash Finish", True)
                Dim strPanelProfile As String = GetQuestionCurrentBackEndValue(common.Windows(J), "Unit", "Panel Profile", True)


                'Check the Condition
                'Sash Material is Wood, Exterior Sash Finish is K-Kron2, Panel Style is Raised and Panel Profile is not All Glass
                If (strSashMaterial = "Wood") And _
                   (strUnitPanelStyle.Contains("Panel")) And _
                   (strExtSashFinish = "K-Kron2" Or strExtSashFinish = "Primed Latex") And _
                   (strPanelProfile <> "All Glass" And EorM = False) Then

                    PrintedWithin = True
                    Exit For
                End If


            End If
        Next


        If PrintedWithin = True Then
            AddWindowLimitation_ManufacturerNote("Finish warranty is VOID with application of K-Kron2 or Primed Latex on raised panel doors.", common)
        End If


        '1102 - Exterior Sash or Frame Finish selected is Double Coat Clear or Stain with Double Coat Sealer on wood units
        '*************************************************************************************************************
        PrintedWithin = False
        ' This check has no product-type filter. Any unit whose exterior sash or frame finish is
        ' one of the two clear or sealer finishes is enough, and the loop stops at the first such
        ' unit.
        For J As Integer = 0 To common.Windows.Count - 1

            'Get Question Value
            Dim strExtSashFinish As String = GetQuestionCurrentBackEndValue(common.Windows(J), "Species-Finish-Color", "Exterior Sash Finish", True)
            Dim strExtFrameFinish As String = GetQuestionCurrentBackEndValue(common.Windows(J), "Species-Finish-Color", "Exterior Frame Finish", True)

            'Check the Condition
            'Exterior Sash or Frame Finish selected is Double Coat Clear or Stain with Double Coat Sealer
            If (strExtSashFinish = "Double Coat Clear" Or strExtSashFinish = "Stain with Double Coat Sealer" Or (strExtFrameFinish = "Double Coat Clear" Or strExtFrameFinish = "Stain with Double Coat Sealer")) Then
                PrintedWithin = True
                Exit For
            End If

        Next

        If PrintedWithin = True Then
            AddWindowLimitation_ManufacturerNote("Exterior finish warranty is VOID with application of Double Coat Clear or Stain with Double Coat Sealer on wood units.", common)
        End If


        '1104 - The species is Mixed Grain Fir and the finish that has been taken is Colored Prefinish, KP2 Primed or Stain
        ' 		 with Double Coat Sealer, Colored Prefinish, KP2 Primed.
        'Mixed Grain Fir may be subbed only  w/ K-Kron on Painted Surfaces
        '*************************************************************************************************************
        PrintedWithin = False
        For J As Integer = 0 To common.Windows.Count - 1

            'Get Question Value
            Dim strExtSpecies As String = GetQuestionCurrentBackEndValue(common.Windows(J), "Species-Finish-Color", "Species", True)
            Dim strIntFinish As String = GetQuestionCurrentBackEndValue(common.Windows(J), "Species-Finish-Color", "Interior Finish", True)
            Dim strExtFinishType As String = GetQuestionCurrentBackEndValue(common.Windows(J), "Species-Finish-Color", "Exterior Finish Type", True)
            Dim strChgSpc As String = GetQuestionCurrentBackEndValue(common.Windows(J), "Species-Finish-Color", "Change Species", True)

            'Check the Condition
            'Paint (no adjacent exterior finish) isn't any better than two coat paint
            If (strExtSpecies.Contains("Mixed Grain Fir") And (strIntFinish = "Primed Latex" Or strIntFinish = "Colored Prefinish" Or strIntFinish = "Double Coat Clear" Or strIntFinish.Contains("Stain"))) Or (strExtSpecies.Contains("Mixed Grain Fir") And (strExtFinishType = "Primed Latex") And (strChgSpc = "Visible Interior and Exterior")) Then
                PrintedWithin = True
                Exit For
            End If

        Next

        If PrintedWithin = True Then
            AddWindowLimitation_ManufacturerNote("Grain raise may occur on Mixed Grain Fir when using latex or stain finishes.", common)
        End If


        '1106 - Frame Species is Primed, but the unit is not Unfinished
        '*************************************************************************************************************
        PrintedWithin = False
        For J As Integer = 0 To common.Windows.Count - 1

            'Get Question Value
            Dim strFrmSpecies As String = GetQuestionCurrentBackEndValue(common.Windows(J), "Species-Finish-Color", "Frame Species", True)
            Dim strUnitFinish As String = GetQuestionCurrentBackEndValue(common.Windows(J), "Species-Finish-Color", "Unit Finish", True)

            'Check the Condition
            'Frame Species is Primed, but the unit is not Unfinished
            If CC_IsInteriorDoor(common.Windows(J)) And strFrmSpecies = "Primed" And strUnitFinish <> "Unfinished" Then
                PrintedWithin = True
                Exit For
            End If

        Next

        If PrintedWithin = True Then
            AddWindowLimitation_ManufacturerNote("Unit Finish will only apply to the Sash. Primed Frame cannot have a finish.", common)
        End If


        '1109 - Species selected by the user, excluding Milenix Pine is taking a solid color finish
        '*************************************************************************************************************
        '6.) Add in Yes No Substitution Clarification to CM Wrapper
        'Whenever these finishes are expected on key species:
        'Substitute No: CM Only
        'Substitute Yes: Limitations and CM's
        PrintedWithin = False
        ' DifferentSpecies is reused here to record that some unit answered No to the pine veneer
        ' substitution question. PrintedWithin records that a substitution case was found.
        DifferentSpecies = False
        For J As Integer = 0 To common.Windows.Count - 1
            'Get Question Value
            Dim strSpTemp_V As String = GetQuestionCurrentBackEndValue(common.Windows(J), "Species-Finish-Color", "Species", True)
            Dim strFSpTempA1_R As String = GetQuestionCurrentBackEndValue(common.Windows(J), "Species-Finish-Color", "Frame Species", True)
            Dim strGSp_U As String = GetQuestionCurrentBackEndValue(common.Windows(J), "Species-Finish-Color", "Grille Species", True)
            Dim strSSp_Z As String = GetQuestionCurrentBackEndValue(common.Windows(J), "Species-Finish-Color", "Screen Species", True)
            Dim strIntFinish As String = GetQuestionCurrentBackEndValue(common.Windows(J), "Species-Finish-Color", "Interior Finish", True)
            Dim strExtFinishType As String = GetQuestionCurrentBackEndValue(common.Windows(J), "Species-Finish-Color", "Exterior Finish Type", True)
            Dim strEFS As String = GetQuestionCurrentBackEndValue(common.Windows(J), "Species-Finish-Color", "Exterior Sash Finish", True)
            Dim strEFF As String = GetQuestionCurrentBackEndValue(common.Windows(J), "Species-Finish-Color", "Exterior Frame Finish", True)
            Dim strIFS As String = GetQuestionCurrentBackEndValue(common.Windows(J), "Species-Finish-Color", "Interior Sash Finish", True)
            Dim strIFF As String = GetQuestionCurrentBackEndValue(common.Windows(J), "Species-Finish-Color", "Interior Frame Finish", True)
            Dim strGF As String = GetQuestionCurrentBackEndValue(common.Windows(J), "Species-Finish-Color", "Grille Finish", True)
            Dim strSF_AB As String = GetQuestionCurrentBackEndValue(common.Windows(J), "Species-Finish-Color", "Screen Finish", True)
            Dim strChgSp_S As String = GetQuestionCurrentBackEndValue(common.Windows(J), "Species-Finish-Color", "Change Species", True)
            Dim strChgFSp_S As String = GetQuestionCurrentBackEndValue(common.Windows(J), "Species-Finish-Color", "Change Frame Species", True)
            Dim strSbPnVnr As String = GetQuestionCurrentBackEndValue(common.Windows(J), "Species-Finish-Color", "Substitute Pine Veneer on Painted Surfaces", True)

            ' Only units answering Yes are tested for substitution. An answer of No only marks
            ' DifferentSpecies, and any other answer, including an empty one, is ignored.
            If strSbPnVnr = "Yes" Then
                ' The same seven-species list is applied independently to the main species, frame
                ' species, grille species and screen species. Any one match with a qualifying
                ' finish sets the flag for the whole job.
                Select Case strSpTemp_V
                    Case "Oak", "White Oak", "Spanish Cedar", "Walnut", "Sapele", "Mahogany (African)", "Ash"
                        ' Change Species is matched with Contains, so an answer mentioning both
                        ' Interior and Exterior lets the finishes on either side qualify. The
                        ' interior side accepts three finishes on the general, sash or frame
                        ' interior finish, while the exterior side accepts only two finishes on
                        ' the finish type, sash or frame.
                        If (strChgSp_S.Contains("Interior") And (strIntFinish = "KP2 Primed" Or strIntFinish = "Colored Prefinish" Or strIntFinish = "K-Kron2" Or strIFS = "KP2 Primed" Or strIFS = "Colored Prefinish" Or strIFS = "K-Kron2" Or strIFF = "KP2 Primed" Or strIFF = "Colored Prefinish" Or strIFF = "K-Kron2")) _
                        Or (strChgSp_S.Contains("Exterior") And (strExtFinishType = "KP2 Primed" Or strExtFinishType = "K-Kron2" Or strEFS = "KP2 Primed" Or strEFS = "K-Kron2" Or strEFF = "KP2 Primed" Or strEFF = "K-Kron2")) Then
                            PrintedWithin = True
                        End If
                End Select
                Select Case strFSpTempA1_R
                    Case "Oak", "White Oak", "Spanish Cedar", "Walnut", "Sapele", "Mahogany (African)", "Ash"
                        ' The frame species is judged only on the frame finishes and on Change
                        ' Frame Species, not on Change Species.
                        If (strChgFSp_S.Contains("Interior") And (strIFF = "KP2 Primed" Or strIFF = "Colored Prefinish" Or strIFF = "K-Kron2")) _
                        Or (strChgFSp_S.Contains("Exterior") And (strEFF = "KP2 Primed" Or strEFF = "K-Kron2")) Then
                            PrintedWithin = True
                        End If
                End Select
                Select Case strGSp_U
                    Case "Oak", "White Oak", "Spanish Cedar", "Walnut", "Sapele", "Mahogany (African)", "Ash"
                        ' Grilles qualify only with Colored Prefinish, while screens, tested next,
                        ' qualify with either of two finishes.
                        If strGF = "Colored Prefinish" Then
                            PrintedWithin = True
                        End If
                End Select
                Select Case strSSp_Z
                    Case "Oak", "White Oak", "Spanish Cedar", "Walnut", "Sapele", "Mahogany (African)", "Ash"
                        If strSF_AB = "Colored Prefinish" Or strSF_AB = "KP2 Primed" Then
                            PrintedWithin = True
                        End If
                End Select
            ElseIf strSbPnVnr = "No" Then
                DifferentSpecies = True
            End If

        Next

        ' The two notes exclude each other. The substitution note wins whenever any Yes unit
        ' qualified, and the grainy-appearance note appears only when no unit qualified and at
        ' least one unit answered No; a qualifying Oak unit plus another unit answering No
        ' therefore gives only the substitution note.
        If PrintedWithin = True Then
            AddWindowLimitation_ManufacturerNote("The Species selected will be substituted with Pine on the painted surfaces only to give a smooth apearance. If truly desiring this species of wood to be painted, please select No for the Substitute Pine Veneer question.", common)
        ElseIf DifferentSpecies = True Then
            AddWindowLimitation_ManufacturerNote("The Species selected when painted with a solid color finish will appear rather grainy due to the porosity of the wood.", common)
        End If

        '1110 - Darker colors have been selected.  Darker colors will result in higher heat absorption and potential bleeding.
        '*************************************************************************************************************
        'ALL stand alone component parts wood
        PrintedWithin = False
        ' blnSCPIsParts is refreshed for every unit. The loop has no early exit: each surface test
        ' below can set the flag, and one note covers the whole job.
        Dim blnSCPIsParts As Boolean
        For J As Integer = 0 To common.Windows.Count - 1
            Dim strCPT As String = GetQuestionCurrentBackEndValue(common.Windows(J), "Unit", "Component Part Type", True)
            Dim strSashMat As String = GetQuestionCurrentBackEndValue(common.Windows(J), "Unit", "Sash Material", True)
            Dim strComponentPart As String = GetQuestionCurrentBackEndValue(common.Windows(J), "Unit", "Component Part", True)
            Dim strPartCategory As String = GetQuestionCurrentBackEndValue(common.Windows(J), "Component Parts", "Part Category", True)
            Dim strFinishType As String = GetQuestionCurrentBackEndValue(common.Windows(J), "Component Parts", "Finish Type", True)
            Dim strColor As String = GetQuestionCurrentBackEndValue(common.Windows(J), "Component Parts", "Color", True)
            blnSCPIsParts = CC_IsStandAloneComponentPartsWoodPart(common.Windows(J))

            Dim strFEFS As String = GetQuestionCurrentBackEndValue(common.Windows(J), "Species-Finish-Color", "Exterior Sash Finish", True)
            Dim strFEFF As String = GetQuestionCurrentBackEndValue(common.Windows(J), "Species-Finish-Color", "Exterior Frame Finish", True)
            Dim strFIFS As String = GetQuestionCurrentBackEndValue(common.Windows(J), "Species-Finish-Color", "Interior Sash Finish", True)
            Dim strFIFF As String = GetQuestionCurrentBackEndValue(common.Windows(J), "Species-Finish-Color", "Interior Frame Finish", True)
            ' The five dark colors are the same on every surface. The exterior and interior frame
            ' tests also accept the general Exterior Color or Interior Color answer, while the
            ' sash tests look only at their own sash color, and every test first requires the
            ' matching surface finish to be exactly the named finish.
            Dim strExtColor_N As String = GetQuestionCurrentBackEndValue(common.Windows(J), "Species-Finish-Color", "Exterior Color", True)
            Dim strIntColor_N As String = GetQuestionCurrentBackEndValue(common.Windows(J), "Species-Finish-Color", "Interior Color", True)
            Dim strEscColor_N As String = GetQuestionCurrentBackEndValue(common.Windows(J), "Species-Finish-Color", "Exterior Sash Color", True)
            Dim strEFrCl_Y As String = GetQuestionCurrentBackEndValue(common.Windows(J), "Species-Finish-Color", "Exterior Frame Color", True)
            Dim strIfsColor_Q As String = GetQuestionCurrentBackEndValue(common.Windows(J), "Species-Finish-Color", "Interior Sash Color", True)
            Dim strIFrCl_N As String = GetQuestionCurrentBackEndValue(common.Windows(J), "Species-Finish-Color", "Interior Frame Color", True)
            Dim strECasFin_Y As String = GetQuestionCurrentBackEndValue(common.Windows(J), "Species-Finish-Color", "Exterior Casing Finish", True)
            Dim strEFrCl_C As String = GetQuestionCurrentBackEndValue(common.Windows(J), "Species-Finish-Color", "Exterior Casing/Accessories Color", True)
            Dim strEduBM_B As String = GetQuestionCurrentBackEndValue(common.Windows(J), "Species-Finish-Color", "Exterior Bar Material", True)
            Dim strEduBFn_D As String = GetQuestionCurrentBackEndValue(common.Windows(J), "Species-Finish-Color", "Exterior Divided Lite Bar Finish", True)
            Dim strEduBCl_P As String = GetQuestionCurrentBackEndValue(common.Windows(J), "Species-Finish-Color", "Exterior Divided Lite Bar Color", True)

            'Exterior Frame
            If strFEFF = "K-Kron2" AndAlso (strEFrCl_Y = "Bronze" Or strEFrCl_Y = "Coal Black" Or strEFrCl_Y = "Onyx" Or strEFrCl_Y = "Corbeau" Or strEFrCl_Y = "Midnight" Or strExtColor_N = "Bronze" Or strExtColor_N = "Coal Black" Or strExtColor_N = "Onyx" Or strExtColor_N = "Corbeau" Or strExtColor_N = "Midnight") Then
                PrintedWithin = True
            End If

            'Exterior Sash
            If strFEFS = "K-Kron2" AndAlso (strEscColor_N = "Bronze" Or strEscColor_N = "Coal Black" Or strEscColor_N = "Onyx" Or strEscColor_N = "Corbeau" Or strEscColor_N = "Midnight") Then
                PrintedWithin = True
            End If

            'Interior Frame
            If strFIFF = "K-Kron2" AndAlso (strIFrCl_N = "Bronze" Or strIFrCl_N = "Coal Black" Or strIFrCl_N = "Onyx" Or strIFrCl_N = "Corbeau" Or strIFrCl_N = "Midnight" Or strIntColor_N = "Bronze" Or strIntColor_N = "Coal Black" Or strIntColor_N = "Onyx" Or strIntColor_N = "Corbeau" Or strIntColor_N = "Midnight") Then
                PrintedWithin = True
            End If

            'Interior Sash
            If strFIFS = "K-Kron2" AndAlso (strIfsColor_Q = "Bronze" Or strIfsColor_Q = "Coal Black" Or strIfsColor_Q = "Onyx" Or strIfsColor_Q = "Corbeau" Or strIfsColor_Q = "Midnight") Then
                PrintedWithin = True
            End If

            'Component Parts Kit
            If strUnitType = "Component Part Kit" Then

                'Add in Exterior Casing/Accessories Kits
                If strCPT = "Exterior Casing/Accessories" And strFEFF = "K-Kron2" AndAlso (strEFrCl_C = "Bronze" Or strEFrCl_C = "Coal Black" Or strEFrCl_C = "Onyx" Or strEFrCl_C = "Corbeau" Or strEFrCl_C = "Midnight") Then
                    ' This kit block depends on strUnitType from the first unit, so every unit is
                    ' tested here whenever the first unit is a component part kit. Casing kits
                    ' reuse the frame finish answers together with the casing color, and PDL kits
                    ' use the divided lite bar finish and color.
                    PrintedWithin = True
                End If

                'Add in Interior Casing/Accessories Kits
                If strCPT = "Interior Casing/Accessories" And strFIFF = "K-Kron2" AndAlso (strIFrCl_N = "Bronze" Or strIFrCl_N = "Coal Black" Or strIFrCl_N = "Onyx" Or strIFrCl_N = "Corbeau" Or strIFrCl_N = "Midnight") Then
                    PrintedWithin = True
                End If

                'Add in PDL Kits
                If strCPT = "PDL Kit" AndAlso strEduBFn_D = "K-Kron2" AndAlso (strEduBCl_P = "Bronze" Or strEduBCl_P = "Coal Black" Or strEduBCl_P = "Onyx" Or strEduBCl_P = "Corbeau" Or strEduBCl_P = "Midnight") Then
                    PrintedWithin = True
                End If
            End If

            'Add in Stand Alone Component Parts Wood Parts
            If blnSCPIsParts = True Then
                ' Stand-alone wood parts are judged on the Component Parts group's Finish Type and
                ' Color answers instead of the Species-Finish-Color questions.
                If strFinishType = "K-Kron2" AndAlso (strColor = "Bronze" Or strColor = "Coal Black" Or strColor = "Onyx" Or strColor = "Corbeau" Or strColor = "Midnight") Then
                    PrintedWithin = True
                End If
            End If

        Next

        If PrintedWithin = True Then
            AddWindowLimitation_ManufacturerNote("Dark colors have the potential for higher heat absorption which may result in the distortion of unit components or pitch bleed in wood. Pitch bleed or component distortion due to excessive heat absorption is not covered by our warranty.", common)
        End If

        '1113 Wood Species Color Match" was selected but the finish is not either unfinished or double coat clear.
        '*************************************************************************************************************
        PrintedWithin = False
        For J As Integer = 0 To common.Windows.Count - 1

            'Get Questions
            Dim strWdSpCMatch As String = GetQuestionCurrentBackEndValue(common.Windows(J), "Species-Finish-Color", "Wood Species Color Match", True)

            ' Any answer other than No or empty, on any unit, sets the note; the unit's finish
            ' itself is not inspected.
            If strWdSpCMatch <> "No" And strWdSpCMatch <> "" Then
                PrintedWithin = True
            End If
        Next

        If PrintedWithin = True Then
            AddWindowLimitation_ManufacturerNote("Wood Species Color Match option only applies to Unfinished, Double Coat Clear or Stain with Double Coat Sealer.", common)
        End If


        '1601 - Hardware color is not matching unit color.
        '*************************************************************************************************************
        PrintedWithin = False
        ' The hardware check reuses PrintedWithin for hardware mismatches and HardMsg for screen
        ' mismatches, and CustomMsg collects the keyed-cylinder reminder. The whole check runs
        ' only when the first unit is vinyl.
        EorM = False
        HardMsg = False
        Dim CustomMsg As Boolean = False
        If CC_IsVinyl(common.Windows(0)) = True Then
            For J As Integer = 0 To common.Windows.Count - 1
                'Get the 3 options in order to determine the Hardware color
                Dim strHardwareAccessoriesHardwareColor_AQ As String = GetQuestionCurrentBackEndValue(common.Windows(J), "Hardware-Accessories", "Hardware Color", True)
                Dim strESColor_H As String = GetQuestionCurrentBackEndValue(common.Windows(J), "Species-Finish-Color", "Exterior Color", True)
                Dim strUnit_E_Color_CC As String = GetQuestionCurrentBackEndValue(common.Windows(J), "Species-Finish-Color", "Exterior Coating Color", True)

                Dim strESCFrmClr_Y As String = GetQuestionCurrentBackEndValue(common.Windows(J), "Species-Finish-Color", "Exterior Coating Frame Color", True)
                Dim strEccSashColor_CD As String = GetQuestionCurrentBackEndValue(common.Windows(J), "Species-Finish-Color", "Exterior Coating Sash Color", True)

                Dim strIntColor_N As String = GetQuestionCurrentBackEndValue(common.Windows(J), "Species-Finish-Color", "Interior Color", True)
                Dim strScreenColor_Y As String = GetQuestionCurrentBackEndValue(common.Windows(J), "Species-Finish-Color", "Screen Color", True)
                ' Within this loop, ExtensionJambStainFinish and ClayRusticAdded are reset for
                ' each unit. ExtensionJambStainFinish marks a sash that takes a coating color and
                ' ClayRusticAdded marks a frame that takes one, in place of the plain exterior
                ' color.
                ExtensionJambStainFinish = False
                ClayRusticAdded = False
                ' The flags are snapshotted before the unit's branches run, because each branch
                ' sets PrintedWithin or HardMsg to True and may then clear it. Without the
                ' snapshot, a later matching unit could erase a mismatch found on an earlier unit.
                Dim blnHwPrior As Boolean = PrintedWithin
                Dim blnScreenPrior As Boolean = HardMsg
                Dim strHardAccUnitColor_Y As String = strESColor_H
                Dim strHardAccUnitColor_Y2 As String = strESColor_H
                ' A filled Exterior Coating Color replaces the exterior color for both the frame
                ' (_Y) and the sash (_Y2). Otherwise the frame and sash coating colors replace it
                ' separately when they are filled and not None; for example, exterior White with
                ' frame coating Bronze and sash coating None gives frame Bronze and sash White.
                If strUnit_E_Color_CC <> "" Then
                    strHardAccUnitColor_Y = strUnit_E_Color_CC
                    strHardAccUnitColor_Y2 = strUnit_E_Color_CC
                    ExtensionJambStainFinish = True
                    ClayRusticAdded = True
                Else
                    If strESCFrmClr_Y <> "" And strESCFrmClr_Y <> "None" Then
                        strHardAccUnitColor_Y = strESCFrmClr_Y
                        ClayRusticAdded = True
                    End If
                    If strEccSashColor_CD <> "" And strEccSashColor_CD <> "None" Then
                        strHardAccUnitColor_Y2 = strEccSashColor_CD
                        ExtensionJambStainFinish = True
                    End If
                End If

                ' This value is the interior color when one is given and the exterior color
                ' otherwise. The hung and casement branches compare hardware against it, and the
                ' casement branch also compares the screen color against it.
                Dim strHardAccUnitColor_Y_ScreenColor As String = strESColor_H
                If strIntColor_N <> "" Then
                    strHardAccUnitColor_Y_ScreenColor = strIntColor_N
                End If

                ' Only the first matching branch runs: hung and slider shapes first, then
                ' casement-type shapes, then sliding doors. Any other unit leaves both flags at
                ' their prior values.
                If CC_IsDoubleHung(common.Windows(J)) Or _
                        CC_IsSingleHung(common.Windows(J)) Or _
                        CC_IsDoubleSlider(common.Windows(J)) Or _
                        CC_IsSingleSlider(common.Windows(J)) Or _
                        CC_IsTripleSlider(common.Windows(J)) Or _
                        CC_IsPictureSlider(common.Windows(J)) Or _
                        CC_IsDoubleHungBay(common.Windows(J)) Or _
                        CC_IsSingleHungBay(common.Windows(J)) Then

                    ' The unit is flagged whenever both colors are filled, then cleared by any of
                    ' three exceptions: a white laminate with White hardware, any laminate with
                    ' Clay (Rustic) hardware, or identical texts. For example, Dark Oak Laminate
                    ' with Clay (Rustic) hardware is cleared, while an interior of Tan with White
                    ' hardware stays flagged.
                    If strHardAccUnitColor_Y_ScreenColor <> "" And strHardwareAccessoriesHardwareColor_AQ <> "" Then
                        PrintedWithin = True
                        If (strHardAccUnitColor_Y_ScreenColor = "White Laminate" Or strHardAccUnitColor_Y_ScreenColor = "White Ash Laminate") And strHardwareAccessoriesHardwareColor_AQ = "White" Then
                            PrintedWithin = False
                        ElseIf (strHardAccUnitColor_Y_ScreenColor.Contains("Laminate") And strHardwareAccessoriesHardwareColor_AQ = "Clay (Rustic)") Then
                            PrintedWithin = False
                        ElseIf strHardAccUnitColor_Y_ScreenColor = strHardwareAccessoriesHardwareColor_AQ Then
                            PrintedWithin = False
                        End If
                    End If

                    ' Hung and slider units compare the screen color with the frame color chosen
                    ' by the coating precedence above, not with the interior color. A plain
                    ' difference sets HardMsg, and an empty value on either side skips the test.
                    If Not (strHardAccUnitColor_Y = "") And Not (strScreenColor_Y = "") Then
                        If strHardAccUnitColor_Y <> strScreenColor_Y Then
                            HardMsg = True
                        End If
                    End If
                ElseIf CC_IsCasement(common.Windows(J)) Or _
                        CC_IsAwning(common.Windows(J)) Or _
                        CC_IsBasement(common.Windows(J)) Or _
                        CC_IsCasementBay(common.Windows(J)) Or _
                        CC_IsCasementBow(common.Windows(J)) Then

                    ' Casement-type units follow the same hardware rules, except that the Clay
                    ' (Rustic) exception leaves out the two white laminates. White Laminate with
                    ' Clay (Rustic) hardware therefore stays flagged.
                    If strHardAccUnitColor_Y_ScreenColor <> "" And strHardwareAccessoriesHardwareColor_AQ <> "" Then
                        PrintedWithin = True
                        If (strHardAccUnitColor_Y_ScreenColor = "White Laminate" Or strHardAccUnitColor_Y_ScreenColor = "White Ash Laminate") And strHardwareAccessoriesHardwareColor_AQ = "White" Then
                            PrintedWithin = False
                        ElseIf (Not (strHardAccUnitColor_Y_ScreenColor = "White Laminate" Or strHardAccUnitColor_Y_ScreenColor = "White Ash Laminate")) And strHardAccUnitColor_Y_ScreenColor.Contains("Laminate") And strHardwareAccessoriesHardwareColor_AQ = "Clay (Rustic)" Then
                            PrintedWithin = False
                        ElseIf strHardAccUnitColor_Y_ScreenColor = strHardwareAccessoriesHardwareColor_AQ Then
                            PrintedWithin = False
                        End If
                    End If

                    ' The casement screen test compares against the interior-or-exterior color
                    ' and, unlike the hung branch, lets a white laminate pass with a White screen.
                    If Not (strHardAccUnitColor_Y_ScreenColor = "") And Not (strScreenColor_Y = "") Then
                        HardMsg = True
                        If ((strHardAccUnitColor_Y_ScreenColor = "White Laminate" Or strHardAccUnitColor_Y_ScreenColor = "White Ash Laminate") And strScreenColor_Y = "White") Then
                            HardMsg = False
                        ElseIf strHardAccUnitColor_Y_ScreenColor = strScreenColor_Y Then
                            HardMsg = False
                        End If
                    End If
                ElseIf CC_IsSlidingDoor(common.Windows(J)) Then
                    ' Sliding doors need the interior-or-exterior color, the sash color and the
                    ' hardware color all filled. When the sash takes a coating color or an
                    ' interior color is given, only Bright Brass hardware clears the flag;
                    ' otherwise the hardware must equal the sash color.
                    If Not (strHardAccUnitColor_Y_ScreenColor = "") And Not (strHardAccUnitColor_Y2 = "") And Not (strHardwareAccessoriesHardwareColor_AQ = "") Then
                        PrintedWithin = True
                        If (ExtensionJambStainFinish = True Or Not strIntColor_N = "") And strHardwareAccessoriesHardwareColor_AQ = "Bright Brass" Then
                            PrintedWithin = False
                        ElseIf (ExtensionJambStainFinish = True Or Not strIntColor_N = "") Then
                            'add 'Keyed Cylinder'  on hardware message 
                            Dim strHardware_L_Ques As String = GetQuestionCurrentBackEndValue(common.Windows(J), "Hardware-Accessories", "Door Hardware", True)
                            ' In the coated or interior-colored case without Bright Brass, the
                            ' mismatch stays flagged. Door hardware described as without a keyed
                            ' cylinder, on units of the one series named here, also queues the
                            ' soft reminder.
                            If strHardware_L_Ques.Contains("w/o Keyed Cylinder") = True Then
                                If common.Windows(J).SeriesName = "Latitude Series" Then
                                    CustomMsg = True
                                End If
                            End If
                        Else
                            If strHardwareAccessoriesHardwareColor_AQ = strHardAccUnitColor_Y2 Then
                                PrintedWithin = False
                            End If
                        End If
                    End If

                    If Not strHardAccUnitColor_Y = "" And Not strScreenColor_Y = "" Then
                        If Not strHardAccUnitColor_Y = strScreenColor_Y Then
                            HardMsg = True
                        End If
                    End If
                End If
                ' OR-ing with the snapshot keeps both flags sticky across units, so their final
                ' values mean that at least one unit mismatched.
                PrintedWithin = PrintedWithin Or blnHwPrior
                HardMsg = HardMsg Or blnScreenPrior
            Next
        End If

        If PrintedWithin = True Then

            AddWindowLimitation_ManufacturerNote("Hardware Color mismatch found. Verify that the desired Unit and Hardware Colors are selected.", common)

        End If

        If HardMsg = True Then
            AddWindowLimitation_ManufacturerNote("Screen Color mismatch found. Verify that the desired Unit and Screen Colors are selected.", common)
        End If

        ' The reminder is soft and independent of the two mismatch notes, so a single job can
        ' receive all three messages.
        If CustomMsg = True Then
            AddWindowLimitation_Soft("Reminder: To get the default hardware color of Bright Brass, hardware w/ Keyed Cylinder must be selected.", common)
        End If

        '1603 - For all units on the job, Wood Treatment "No" was selected.
        '*************************************************************************************************************
        PrintedWithin = False
        For J As Integer = 0 To common.Windows.Count - 1
            Dim strWoodTreatment_H As String = GetQuestionCurrentBackEndValue(common.Windows(J), "Species-Finish-Color", "Wood Treatment", True)

            ' A single unit answering No is enough to add the note, and the loop stops there.
            If strWoodTreatment_H = "No" Then
                PrintedWithin = True
                Exit For
            End If


        Next

        If PrintedWithin = True Then
            AddWindowLimitation_ManufacturerNote("Milenix will make every effort to provide all components of this job with no Wood Treatment. However, we cannot guarantee total conformance and will not be held responsible if some parts are treated. Please note: Non Wood Treatment units will void all warranties except glass and hardware.", common)
        End If


        '1604 - Pocket Window Jambliners are Maple unless the Interior Species has been selected to be Pine.
        '*************************************************************************************************************
        PrintedWithin = False
        For J As Integer = 0 To common.Windows.Count - 1

            If CC_IsPocketWindow(common.Windows(J)) = True Then
                Dim strIntSpecies_K_1604 As String = GetQuestionCurrentBackEndValue(common.Windows(J), "Species-Finish-Color", "Species", True)

                ' Only pocket windows are checked, and an empty species is skipped. The note
                ' appears for the first pocket window whose species is filled and is neither Pine
                ' nor Maple.
                If strIntSpecies_K_1604 <> "" And strIntSpecies_K_1604 <> "Pine" And strIntSpecies_K_1604 <> "Maple" Then
                    PrintedWithin = True
                    Exit For
                End If
            End If
        Next

        If PrintedWithin = True Then
            AddWindowLimitation_ManufacturerNote("Jambliner Covers will be Maple for Interior Species other than Pine.", common)
        End If


        '1605 - Grille Style is "True Divided Lite" and Unit Type is Ultra or Classic Series 110 and 210, Sash Material will be Wood
        '*************************************************************************************************************
        PrintedWithin = False
        For J As Integer = 0 To common.Windows.Count - 1
            Dim strGrStyle As String = GetGrilleAppBackEndValue(common.Windows(J).Grilleapp)
            Dim strSashMat As String = GetQuestionCurrentBackEndValue(common.Windows(J), "Unit", "Sash Material", True)
            ' The series test uses the job-wide SeriesName, so only the grille style varies from
            ' unit to unit. The first unit with True Divided Lites in either of the two series
            ' ends the loop.
            If (SeriesName = "Ultra Series" Or SeriesName = "Classic Series") And strGrStyle = "True Divided Lites" Then
                PrintedWithin = True
                Exit For
            End If
        Next

        If PrintedWithin = True Then
            AddWindowLimitation_ManufacturerNote("True divided lite sash will be wood.", common)
        End If


        '1606 - Frame Type is "Direct Set" and is a Radius Head
        '*************************************************************************************************************
        PrintedWithin = False
        Dim IsTransom As Boolean
        Dim IsStudio As Boolean
        Dim IsTwoLights As Boolean
        Dim IsOneLight As Boolean
        Dim IsGeo As Boolean
        Dim IsRadius As Boolean

        For J As Integer = 0 To common.Windows.Count - 1

            IsGeo = CC_IsGeometric(common.Windows(J))
            IsRadius = CC_IsRadiusHead(common.Windows(J))
            'Transom Limitation
            IsTransom = CC_IsDoubleSingleHungTransom(common.Windows(J))

            IsStudio = CC_IsDoubleSingleHungStudio(common.Windows(J))
            'Single Light Limitation
            IsOneLight = CC_IsCasementAwningPicture(common.Windows(J))
            IsTwoLights = CC_IsCasementAwningTransom(common.Windows(J))

            Dim strFrameType_E As String = GetQuestionCurrentBackEndValue(common.Windows(J), "Unit", "Frame Type", True)

            ' The flag needs all of these on the same unit: the job series, a Direct Set Frame
            ' Type, a unit classified as either casement-awning-picture or
            ' casement-awning-transom, and a radius head.
            If SeriesName = "Classic Series" And strFrameType_E = "Direct Set" And (IsOneLight = True Or IsTwoLights = True) And IsRadius = True Then
                PrintedWithin = True
                Exit For
            End If
        Next

        If PrintedWithin = True Then
            AddWindowLimitation_ManufacturerNote("Classic Series Direct Set the frame will be wood with K-Kron2.", common)
        End If


        '1607 - Performance Divided Lites with wood exterior bars on units with unfinished, double coat clear,
        '       stain with double coat sealer, high performance clear or custom latex exterior finishes.
        '*************************************************************************************************************
        'Passive OR Active Panels
        PrintedWithin = False
        HardMsg = False
        Dim UnfinishedPDL As Boolean = False
        For J As Integer = 0 To common.Windows.Count - 1
            Dim strGrStyle As String = GetGrilleAppBackEndValue(common.Windows(J).Grilleapp)
            Dim strExtSashFin As String = GetQuestionCurrentBackEndValue(common.Windows(J), "Species-Finish-Color", "Exterior Sash Finish", True)
            Dim strExtFrameFin As String = GetQuestionCurrentBackEndValue(common.Windows(J), "Species-Finish-Color", "Exterior Frame Finish", True)
            Dim strExtFinType As String = GetQuestionCurrentBackEndValue(common.Windows(J), "Species-Finish-Color", "Exterior Finish Type", True)
            Dim strEDLBarFin As String = GetQuestionCurrentBackEndValue(common.Windows(J), "Species-Finish-Color", "Exterior Divided Lite Bar Finish", True)
            Dim strExtBarMat As String = GetQuestionCurrentBackEndValue(common.Windows(J), "Species-Finish-Color", "Exterior Bar Material", True)
            Dim strExtBar As String = GetQuestionCurrentBackEndValue(common.Windows(J).Grilleapp, "Wood Exterior Bar", True)
            Dim strPanelType As String = GetQuestionCurrentBackEndValue(common.Windows(J), "Unit", "Panel Type", True)
            Dim strSlOp_T As String = GetQuestionCurrentBackEndValue(common.Windows(J), "Unit", "Sidelite Operation", True)
            Dim blnAP_AP As Boolean = CC_IsNewKDoorPanels(common.Windows(J))

            ' New door panels of the Deluxe Panel Type skip the warranty test. When their grille
            ' style is Performance Divided Lites they raise the separate fiberglass-bar note
            ' instead, and because both outcomes end the loop, at most one of the two notes is
            ' added.
            If Not (blnAP_AP = True And strPanelType = "Deluxe") Then
                ' And binds tighter than Or inside the parentheses, so a listed sash finish or an
                ' Unfinished finish type counts on its own, while a listed frame finish counts
                ' only when Sidelite Operation is Fixed - Direct Set. Bars finished with either of
                ' the two paint-type finishes, or made of aluminum, are excluded.
                If strGrStyle = "Performance Divided Lites" And _
                       ((strExtSashFin = "Unfinished" Or strExtSashFin = "Double Coat Clear" Or strExtSashFin = "Stain with Double Coat Sealer" Or strExtSashFin = "High Performance Clear" Or strExtSashFin = "Custom Latex") _
                   Or strExtFinType = "Unfinished" _
                   Or (strExtFrameFin = "Unfinished" Or strExtFrameFin = "Double Coat Clear" Or strExtFrameFin = "Stain with Double Coat Sealer" Or strExtFrameFin = "High Performance Clear" Or strExtFrameFin = "Custom Latex") And _
                       strSlOp_T = "Fixed - Direct Set") _
                 And Not (strEDLBarFin = "K-Kron2" Or strEDLBarFin = "Primed Latex") _
                 And Not _
                  strExtBarMat = "Aluminum" Then
                    ' Wood Exterior Bar is read from the grille app. Any answer other than No,
                    ' including an empty one, counts as having wood exterior bars.
                    If strExtBar <> "No" Then
                        PrintedWithin = True
                        Exit For
                    End If
                End If
            Else
                If strGrStyle = "Performance Divided Lites" Then
                    UnfinishedPDL = True
                    Exit For
                End If
            End If
        Next

        If PrintedWithin = True Then
            AddWindowLimitation_ManufacturerNote("Units with unfinished, double coat clear, stain with double coat sealer, high performance clear or custom latex with wood exterior PDL bars will not have a PDL warranty.", common)
        End If

        If UnfinishedPDL = True Then
            AddWindowLimitation_ManufacturerNote("Deluxe Door PDL bars are 1"" fiberglass bars to match the door panel grain.", common)
        End If


        '1608 - Wide stiles power black sash are selected.
        '*************************************************************************************************************
        PrintedWithin = False
        Dim isWide As Boolean
        For J As Integer = 0 To common.Windows.Count - 1
            isWide = CC_IsWideStiles(common.Windows(J))
            ' Each unit's wide-stile test is combined with the job-wide series, so the note
            ' appears as soon as one unit in that series has wide stiles.
            If SeriesName = "Classic Series" And isWide = True Then
                PrintedWithin = True
                Exit For
            End If
        Next

        If PrintedWithin = True Then
            AddWindowLimitation_ManufacturerNote("Wide stiles sash will be wood with K-Kron2.", common)
        End If


        '1609 Interior Finish or Interior Sash Finish is KP2 Primed or Primed Latex on a Removable Grilleapp (GAI = 5)
        '*************************************************************************************************************
        PrintedWithin = False

        For J As Integer = 0 To common.Windows.Count - 1

            Dim strIntFinish_xxxx As String = GetQuestionCurrentBackEndValue(common.Windows(J), "Species-Finish-Color", "Interior Finish", True)
            Dim strIntSashFinish_xxxx As String = GetQuestionCurrentBackEndValue(common.Windows(J), "Species-Finish-Color", "Interior Sash Finish", True)

            If common.Windows(J).Grilleapp IsNot Nothing Then
                ' The Grilleapp is checked for Nothing before its GAI is read. A unit whose GAI is
                ' 5 and whose interior finish or interior sash finish is one of the two primed
                ' finishes sets the note.
                If common.Windows(J).Grilleapp.GAI = 5 Then
                    If strIntFinish_xxxx = "Primed Latex" Or strIntFinish_xxxx = "KP2 Primed" Or strIntSashFinish_xxxx = "Primed Latex" Or strIntSashFinish_xxxx = "KP2 Primed" Then
                        PrintedWithin = True
                        Exit For
                    End If
                End If
            End If
        Next


        If PrintedWithin = True Then
            AddWindowLimitation_ManufacturerNote("Wood removable grilles are not available primed and will be supplied unfinished.", common)
        End If


        '1610 - Radius Sash will be Wood, except for Traditional Ultra in Double Hung and Single Hung Radius Sash
        '*************************************************************************************************************
        PrintedWithin = False
        Dim strModel_X_1610 As String = ""
        ' Checks 1610 and 1611 are both limited to one series. Both classify the radius case by
        ' the parent window set's Shape, using the same list of head shapes.
        If SeriesName = "Ultra Series" Then
            For J As Integer = 0 To common.Windows.Count - 1
                ' Only double hung or single hung units, or their studio form, are considered, and
                ' the Model must contain the one word tested. The Exit For inside the Select Case
                ' leaves the enclosing For loop.
                If CC_IsDoubleHung(common.Windows(J)) Or CC_IsSingleHung(common.Windows(J)) Or CC_IsDoubleSingleHungStudio(common.Windows(J)) Then
                    strModel_X_1610 = GetQuestionCurrentBackEndValue(common.Windows(J), "Unit", "Model", True)
                    Select Case common.Windows.Item(J).ParentWindowset.Shape
                        Case WindowTypes.SCIRCLEHEAD, WindowTypes.MCIRCLEHEAD, WindowTypes.LCIRCLEHEAD, WindowTypes.SRADIUSHEAD, WindowTypes.MRADIUSHEAD, WindowTypes.LRADIUSHEAD, WindowTypes.RADIUSBAULK, WindowTypes.SELLIPTICHEAD, WindowTypes.MELLIPTICHEAD, WindowTypes.LELLIPTICHEAD, WindowTypes.SREPLACEHEAD, WindowTypes.MREPLACEHEAD, WindowTypes.LREPLACEHEAD, WindowTypes.REPHEADBAULK, WindowTypes.TBREPBAULK, WindowTypes.TBREPBAULK_OLD, WindowTypes.TBSCIRCBAULK

                            If strModel_X_1610.Contains("Traditional") Then
                                PrintedWithin = True
                                Exit For
                            End If

                    End Select
                End If
            Next
        End If

        If PrintedWithin = True Then
            AddWindowLimitation_ManufacturerNote("Ultra Traditional radius sash will be wood with K-Kron2.", common)
        End If

        '1611 - Radius Sash will be Wood, except for Magnum in Double Hung and Single Hung Radius Sash
        '*************************************************************************************************************
        PrintedWithin = False
        Dim strModel_X_1611 As String = ""
        If SeriesName = "Ultra Series" Then
            For J As Integer = 0 To common.Windows.Count - 1
                strModel_X_1611 = GetQuestionCurrentBackEndValue(common.Windows(J), "Unit", "Model", True)
                ' Here the model test comes first and is not limited to hung units. Any unit in
                ' the series whose Model contains the word and whose window set has one of the
                ' listed shapes adds the note.
                If strModel_X_1611.Contains("Magnum") Then
                    Select Case common.Windows.Item(J).ParentWindowset.Shape
                        Case WindowTypes.SCIRCLEHEAD, WindowTypes.MCIRCLEHEAD, WindowTypes.LCIRCLEHEAD, WindowTypes.SRADIUSHEAD, WindowTypes.MRADIUSHEAD, WindowTypes.LRADIUSHEAD, WindowTypes.RADIUSBAULK, WindowTypes.SELLIPTICHEAD, WindowTypes.MELLIPTICHEAD, WindowTypes.LELLIPTICHEAD, WindowTypes.SREPLACEHEAD, WindowTypes.MREPLACEHEAD, WindowTypes.LREPLACEHEAD, WindowTypes.REPHEADBAULK, WindowTypes.TBREPBAULK, WindowTypes.TBREPBAULK_OLD, WindowTypes.TBSCIRCBAULK

                            If strModel_X_1611.Contains("Magnum") Then
                                PrintedWithin = True
                                Exit For
                            End If

                    End Select
                End If
            Next
        End If

        If PrintedWithin = True Then
            AddWindowLimitation_ManufacturerNote(" Ultra Magnum radius sash will be wood with K-Kron2.", common)
        End If


        '1612 - Units with no extension jambs applied will have visible pine frame interior regardless of species selected.
        '*************************************************************************************************************
        PrintedWithin = False
        Dim IsCas As Boolean
        Dim IsSlide As Boolean
        Dim IsVL As Boolean
        Dim IsLat As Boolean

        ' The check runs only when the first unit is neither vinyl nor of the CC_IsVivante kind. A
        ' unit then qualifies if CC_IsVistaLuxeWoodCore is True, or if its ShortDescription
        ' mentions Casement or Awning and it is neither inswing, inswing French nor of the
        ' CC_IsVistaLuxe kind.
        If CC_IsVinyl(common.Windows(0)) = False And CC_IsVivante(common.Windows(0)) = False Then
            For J As Integer = 0 To common.Windows.Count - 1

                IsCas = CC_IsInswingCasement(common.Windows(J))
                IsSlide = CC_IsInswingFrenchCasement(common.Windows(J))
                IsVL = CC_IsVistaLuxeWoodCore(common.Windows(J))
                IsLat = CC_IsVistaLuxe(common.Windows(J))

                If IsVL = True Or ((common.Windows(J).ShortDescription.Contains("Casement") Or common.Windows(J).ShortDescription.Contains("Awning")) And Not (IsCas = True Or IsSlide = True) And Not (IsLat = True)) Then

                    Dim strIntSpecies_K_1612 As String = GetQuestionCurrentBackEndValue(common.Windows(J), "Species-Finish-Color", "Change Species", True)
                    ' The current Jamb Depth answer of the parent wrapping is compared with the
                    ' first visible answer in that question's list. If q_21 is Nothing or has no
                    ' visible answers, ans_21 stays Nothing and the unit cannot match.
                    Dim strJA_H_1614 As String = GetQuestionCurrentBackEndValue(common.Windows(J).ParentWrapping, "Casing-Jambs-Trim", "Jamb Depth", True)
                    Dim ans_21 As Answer = Nothing
                    Dim q_21 As Question = common.Windows(J).ParentWrapping.QuestionGroups("Casing-Jambs-Trim").Questions("Jamb Depth")
                    If q_21 IsNot Nothing Then
                        For Each ans_21_a As Answer In q_21.Answers.GetVisibleAnswers
                            If ans_21_a Is Nothing Then Exit For
                            ans_21 = ans_21_a
                            Exit For
                        Next
                    End If


                    ' AndAlso guards ans_21 before its StringValue is read. The unit also needs
                    ' Change Species to be exactly Visible Interior, and the first match ends the
                    ' loop.
                    If ans_21 IsNot Nothing AndAlso strJA_H_1614 = ans_21.StringValue And strIntSpecies_K_1612 = "Visible Interior" Then
                        PrintedWithin = True
                        Exit For
                    End If

                End If

            Next
        End If

        If PrintedWithin = True Then
            AddWindowLimitation_ManufacturerNote("Units with no extension jambs applied will have visible pine frame interior regardless of species selected.", common)
        End If

        '1615 - Radius Head components, with the exception of Ultra Plus will have fingerjoints.
        '*************************************************************************************************************
        PrintedWithin = False
        ' The whole check is gated on the first unit: it must not be vinyl, not stand-alone glass
        ' parts and not stand-alone screen parts. The middle test fails only when CC_IsUltra and
        ' CC_IsComponentPartsExtCasing are both True.
        If CC_IsVinyl(common.Windows(0)) = False And CC_IsStandAloneComponentPartsGlass(common.Windows(0)) = False _
            AndAlso (CC_IsUltra(common.Windows(0)) = False Or CC_IsComponentPartsExtCasing(common.Windows(0)) = False) _
            AndAlso CC_IsStandAloneComponentPartsScreen(common.Windows(0)) = False Then

            For J As Integer = 0 To common.Windows.Count - 1

                Dim strFngrJnts_L As String = GetQuestionCurrentBackEndValue(common.Windows(J), "Species-Finish-Color", "Fingerjoints", True)
                Dim WType As WindowTypes
                WType = common.Windows(0).WindowType

                ' Once the gate is passed, any unit with a radius head raises the note.
                If CC_IsRadiusHead(common.Windows(J)) = True Then
                    PrintedWithin = True
                    Exit For
                End If

            Next

        End If

        If PrintedWithin = True Then
            AddWindowLimitation_ManufacturerNote("Due to manufacturing procedures, all radius components will have fingerjoints.", common)
        End If


        '1616 - Unit Face Protective Film Removed is No
        '*************************************************************************************************************
        PrintedWithin = False
        HardMsg = False
        If CC_IsVinyl(common.Windows(0)) = True Then
            For J As Integer = 0 To common.Windows.Count - 1
                Dim strUnitFaceProFilmRemoval As String = GetQuestionCurrentBackEndValue(common.Windows(J), "Species-Finish-Color", "Unit Face Protective Film Removed", True)

                ' The check is gated on the first unit being vinyl. Any unit answering No sets the
                ' note, and the loop has no early exit.
                If strUnitFaceProFilmRemoval = "No" Then
                    PrintedWithin = True
                End If
            Next

        End If

        If PrintedWithin = True Then
            AddWindowLimitation_ManufacturerNote("Some protective film will be removed through manufacturing process. Any remaining protective film needs to be removed immediately after installation.", common)
        End If


        '1801 - Units serires(Forgent, Teutonic) with the Glastra/Wood exterior will limited with Midnight Film colors.
        '*************************************************************************************************************
        'Slab sliders QTY1 will follow the same directives as Direct set
        PrintedWithin = False
        EorM = False
        HardMsg = False
        ' And binds tighter than Or, so a job in the first series named always enters. A job in
        ' the second series enters only when the first unit is a sliding door or sliding door
        ' transom of the CC_IsFSC kinds.
        If SeriesName = "Forgent Series" Or SeriesName = "Teutonic Series" And (CC_IsFSCSlidingDoor(common.Windows(0)) Or CC_IsFSCSlidingDoorTransom(common.Windows(0))) Then

            'Interior film colors are only available when exterior film is same color and base color is Sahara

            For J As Integer = 0 To common.Windows.Count - 1
                Dim strFilmFrameC As String = GetQuestionCurrentBackEndValue(common.Windows(J), "Species-Finish-Color", "Exterior Film Frame Color", True)
                Dim strFilmSashC As String = GetQuestionCurrentBackEndValue(common.Windows(J), "Species-Finish-Color", "Exterior Film Sash Color", True)
                Dim strIFrameC As String = GetQuestionCurrentBackEndValue(common.Windows(J), "Species-Finish-Color", "Interior Film Frame Color", True)
                Dim strISashC As String = GetQuestionCurrentBackEndValue(common.Windows(J), "Species-Finish-Color", "Interior Film Sash Color", True)
                Dim strBaseC As String = GetQuestionCurrentBackEndValue(common.Windows(J), "Species-Finish-Color", "Base Color", True)
                Dim blnFDS As Boolean = CC_IsForgentDirectSet(common.Windows(J))
                Dim strProductType As String = GetQuestionCurrentBackEndValue(common.Windows(J), "Unit", "Component Part Type", True)
                Dim blnVisInt As Boolean = CC_RunFentechBOM(common.Windows(J))
                Dim blnMooseman As Boolean
                ' dblNumPanel stays 0 when the unit has no parent window set or no Number of
                ' Panels Wide layout question, so such units never count as single-panel sliders.
                Dim dblNumPanel As Single = 0
                If Not common.Windows(J).ParentWindowset Is Nothing Then
                    If Not common.Windows(J).ParentWindowset.LayoutQuestions("Number of Panels Wide") Is Nothing Then
                        dblNumPanel = common.Windows(J).ParentWindowset.LayoutQuestions("Number of Panels Wide").CurrentFloatValue
                    End If
                End If
                blnMooseman = False
                ' blnMooseman marks transoms and one-panel sliding doors in the second series.
                ' Like direct-set units, they are judged on the frame film only, the same way as
                ' Frame Only units.
                If SeriesName = "Teutonic Series" And (CC_IsFSCSlidingDoorTransom(common.Windows(J)) = True Or (CC_IsFSCSlidingDoor(common.Windows(J)) = True And dblNumPanel = 1)) Then
                    blnMooseman = True
                End If
                ' Branch order matters here. Complete units and mull kits that are direct set or
                ' marked by blnMooseman take this first branch and are checked on frame film only,
                ' while other complete units fall to a later branch that also checks the sash
                ' film; for example, interior frame Midnight with exterior frame Midnight,
                ' exterior sash Bronze and base Sahara passes here but fails in that later branch.
                If strUnitType = "Frame Only" Or ((blnFDS = True Or blnMooseman = True) And (strUnitType = "Complete Unit" Or strUnitType = "Mull Kit")) Then
                    If strIFrameC = "Midnight" Then
                        If strFilmFrameC <> "Midnight" Or strBaseC <> "Sahara" Then
                            PrintedWithin = True
                        End If
                    End If
                ElseIf strUnitType = "Sash Only" Then
                    If strISashC = "Midnight" Then
                        If strFilmSashC <> "Midnight" Or strBaseC <> "Sahara" Then
                            PrintedWithin = True
                        End If
                    End If
                ElseIf strUnitType = "Complete Unit" Or strUnitType = "Mull Kit" Then
                    If strIFrameC = "Midnight" Then
                        If strFilmFrameC <> "Midnight" Or strFilmSashC <> "Midnight" Or strBaseC <> "Sahara" Then
                            PrintedWithin = True
                        End If
                    End If
                ElseIf strUnitType = "Component Part Kit" Then
                    ' Component part kits matter only for Glazing Bead parts. Units with blnVisInt
                    ' True are judged by the interior frame film, and the others by the interior
                    ' sash film.
                    If blnVisInt = True Then
                        If strProductType = "Glazing Bead" Then
                            If strIFrameC = "Midnight" Then
                                If strFilmFrameC <> "Midnight" Or strBaseC <> "Sahara" Then
                                    PrintedWithin = True
                                End If
                            End If
                        End If
                    ElseIf strProductType = "Glazing Bead" Then
                        If strISashC = "Midnight" Then
                            If strFilmSashC <> "Midnight" Or strBaseC <> "Sahara" Then
                                PrintedWithin = True
                            End If
                        End If
                    End If
                End If

                ' The Bronze test repeats the Midnight branches with Bronze in place of Midnight.
                ' It records its result in HardMsg so that each color gets its own hard
                ' limitation.
                If strUnitType = "Frame Only" Or ((blnFDS = True Or blnMooseman = True) And (strUnitType = "Complete Unit" Or strUnitType = "Mull Kit")) Then
                    If strIFrameC = "Bronze" Then
                        If strFilmFrameC <> "Bronze" Or strBaseC <> "Sahara" Then
                            HardMsg = True
                        End If
                    End If
                ElseIf strUnitType = "Sash Only" Then
                    If strISashC = "Bronze" Then
                        If strFilmSashC <> "Bronze" Or strBaseC <> "Sahara" Then
                            HardMsg = True
                        End If
                    End If
                ElseIf strUnitType = "Complete Unit" Or strUnitType = "Mull Kit" Then
                    If strIFrameC = "Bronze" Then
                        If strFilmFrameC <> "Bronze" Or strFilmSashC <> "Bronze" Or strBaseC <> "Sahara" Then
                            HardMsg = True
                        End If
                    End If
                ElseIf strUnitType = "Component Part Kit" Then
                    If blnVisInt = True Then
                        If strProductType = "Glazing Bead" Then
                            If strIFrameC = "Bronze" Then
                                If strFilmFrameC <> "Bronze" Or strBaseC <> "Sahara" Then
                                    HardMsg = True
                                End If
                            End If
                        End If
                    ElseIf strProductType = "Glazing Bead" Then
                        If strISashC = "Bronze" Then
                            If strFilmSashC <> "Bronze" Or strBaseC <> "Sahara" Then
                                HardMsg = True
                            End If
                        End If
                    End If
                End If
            Next
        End If

        If PrintedWithin = True Then
            AddWindowLimitation_Hard("The option of Interior Midnight Film is only available when the Base Color is Sahara and the Exterior Film is Midnight.", common)
        End If

        If HardMsg = True Then
            AddWindowLimitation_Hard("The option of Interior Bronze Film is only available when the Base Color is Sahara and the Exterior Film is Bronze.", common)
        End If


        '1901 - Glastra/Wood Extension Jamb Offset and Mulls with Impact do not match
        '*************************************************************************************************************
        PrintedWithin = False
        HardMsg = False

        For J As Integer = 0 To common.Windows.Count - 1
            ' On every pass, the model is read from the first unit and the offset answer from the
            ' first unit's wrapping, and the factory and field mull list covers the whole job.
            ' Only the finish and color answers differ from one unit to the next.
            Dim strModel_FX_1901 As String = GetQuestionCurrentBackEndValue(common.Windows(0), "Unit", "Model", True)
            If SeriesName = "Forgent Series" And strModel_FX_1901 = "Glastra/Wood" Then
                Dim allmulls As MullList = ValidateApproval_GetAllFactoryFieldMulls(common)
                Dim allmull As Mull = Nothing
                Dim blnImpact As Boolean = False
                Dim strIntFrmFin As String = GetQuestionCurrentBackEndValue(common.Windows(J), "Species-Finish-Color", "Interior Frame Finish", True)
                Dim strJambFin As String = GetQuestionCurrentBackEndValue(common.Windows(J), "Species-Finish-Color", "Extension Jamb Finish", True)
                Dim strIntFCo As String = GetQuestionCurrentBackEndValue(common.Windows(J), "Species-Finish-Color", "Interior Frame Color", True)
                Dim strJameColor As String = GetQuestionCurrentBackEndValue(common.Windows(J), "Species-Finish-Color", "Extension Jamb Color", True)
                Dim strOffsetJambtoRO As String = GetQuestionCurrentBackEndValue(common.Windows(0).ParentWrapping, "Casing-Jambs-Trim", "Offset Jambs", True)

                For Each allmull In allmulls
                    If Not allmull.SelectedMullOption Is Nothing Then
                        ' A mull counts as impact when its selected option's backend name is
                        ' either of the two tested values. Mulls with no selected option are
                        ' skipped.
                        If allmull.SelectedMullOption.BackendName = "V707" Or allmull.SelectedMullOption.BackendName = "Impact" Then
                            blnImpact = True
                        End If
                    End If
                Next
                If blnImpact = True Then
                    ' With an impact mull present and all sides offset, a difference between the
                    ' interior frame finish and the jamb finish, or between the interior frame
                    ' color and the jamb color, sets the note. Empty answers are compared like any
                    ' other text.
                    If (strIntFrmFin <> strJambFin Or strIntFCo <> strJameColor) And strOffsetJambtoRO = "All Sides Offset" Then
                        PrintedWithin = True
                    End If
                End If
            End If
        Next
        If PrintedWithin = True Then
            AddWindowLimitation_ManufacturerNote("The combination of stain/prefinish options selected will result in a noticeable overlap of finish type/colors where offset jamb and interior mull covers intersect.", common)
        End If


        '1903 - Ogee Lugs are only available when Exterior Sash Finish is 70% Fluoropolymer.
        '*************************************************************************************************************
        'Add in Ogee Lug Limitation
        PrintedWithin = False
        HardMsg = False
        For J As Integer = 0 To common.Windows.Count - 1
            Dim strOgeeLugs As String = GetQuestionCurrentBackEndValue(common.Windows(J), "Hardware-Accessories", "Ogee Lugs", True)
            Dim strESF As String = GetQuestionCurrentBackEndValue(common.Windows(J), "Species-Finish-Color", "Exterior Sash Finish", True)
            ' A unit in the job-wide series with Ogee Lugs set to Yes fails when its exterior sash
            ' finish text contains Mica or Anodized. The loop continues, but one hard limitation
            ' covers every failing unit.
            If SeriesName = "Ultra Series" And strOgeeLugs = "Yes" Then
                If strESF.Contains("Mica") Or strESF.Contains("Anodized") Then
                    PrintedWithin = True
                End If
            End If
        Next
        If PrintedWithin = True Then
            AddWindowLimitation_Hard("Ogee Lugs are wood K-Kron to match. They are only available when Exterior Sash Finish is 70% Fluoropolymer.", common)
        End If

        '******************************************************************************
        'Custom exterior color codes that match an existing color answer
        For J As Integer = 0 To common.Windows.Count - 1

            'Validate that the Question Group exists for the current Window
            Dim qg As QuestionGroup = common.Windows.Item(J).QuestionGroups("Species-Finish-Color")

            ' This check has no shared flag. Each visible question in a unit's
            ' Species-Finish-Color group is examined and may add its own hard limitation that
            ' names the unit.
            If Not qg Is Nothing Then

                'Display All Visible Questions
                For Each q As Question In qg.Questions.VisibleQuestions()

                    ' A question qualifies by backend name: any name starting with Exterior and
                    ' ending with Color, the Screen Color question when the screen is on the
                    ' exterior, or the Euro Hinge Color question.
                    Dim blnValid1 As Boolean = (q.BackendName.StartsWith("Exterior") And q.BackendName.EndsWith("Color"))
                    Dim blnValid2 As Boolean = (q.BackendName = "Screen Color" AndAlso CC_IsScreenOnExterior(common.Windows.Item(J)))
                    Dim blnValid3 As Boolean = (q.BackendName = "Euro Hinge Color")

                    'If question is an exterior color
                    If (blnValid1 OrElse blnValid2 OrElse blnValid3) Then

                        'Find out if custom color was selected
                        If Not q.CurrentAnswer Is Nothing Then
                            ' Only a visible current answer whose backend name ends in " Custom
                            ' Color" starts the lookup. The text before that suffix names the
                            ' matching code question. For example, an answer "Frame Custom Color"
                            ' leads to the question "Frame Custom Exterior Milenix Color Code".
                            If q.CurrentAnswer.BackendName.EndsWith(" Custom Color") AndAlso q.CurrentAnswer.Visible Then
                                ' HardMsg is reset for each custom answer, so a match found on one
                                ' question cannot trigger the message for another.
                                HardMsg = False
                                Dim strQuestionCustom As String = Replace(q.CurrentAnswer.BackendName, " Custom Color", "")

                                'Look for additional custom answers that can represent a custom color selection
                                Dim colorAlteredQuestion As Question = qg.Questions.Item(strQuestionCustom & " Custom Exterior Milenix Color Code")

                                'Validate that the altered space question is visible and has a value altered on the current window
                                If Not colorAlteredQuestion Is Nothing AndAlso colorAlteredQuestion.Visible AndAlso colorAlteredQuestion.CurrentStringValue.Length > 0 Then
                                    Dim strAnswer As String = ""
                                    Dim dtCustomColors As DataTable = Nothing
                                    ' The entered code is wrapped in % wildcards, so any attribute
                                    ' row whose value contains the code matches. Single quotes in
                                    ' the code are doubled so they stay inside the quoted LIKE
                                    ' text, and each returned Attr2 names a candidate answer on
                                    ' the same question.
                                    Dim SQLStatement As String = "SELECT Attr2 FROM Attributes WHERE GroupID = 276 AND Attr1 = 'MilenixColorCode' AND ATTR3 = '-' AND AttrValue like '%" & Replace(colorAlteredQuestion.CurrentStringValue, "'", "''") & "%'"
                                    FillAttributeDataset(SQLStatement, dtCustomColors, LibraryObject)
                                    For Each drCustomColor As DataRow In dtCustomColors.Rows
                                        Dim strAttr2Val As String = CStr(drCustomColor("Attr2"))
                                        ' Item is tested for Nothing before its BackendName is
                                        ' compared. The first candidate that exists, carries
                                        ' exactly that backend name and is visible wins, and the
                                        ' loop stops there.
                                        If Not q.Answers.Item(strAttr2Val) Is Nothing Then
                                            If q.Answers.Item(strAttr2Val).BackendName = strAttr2Val AndAlso q.Answers.Item(strAttr2Val).Visible Then
                                                HardMsg = True
                                                strAnswer = strAttr2Val
                                                Exit For
                                            End If
                                        End If
                                    Next
                                    If HardMsg = True Then
                                        ' The message quotes the entered code, the question's
                                        ' display name, the matching answer and the unit's
                                        ' VisualIndicator. A unit with several qualifying
                                        ' questions therefore gets one message per question.
                                        AddWindowLimitation_Hard("You can select this Custom Color (" & colorAlteredQuestion.CurrentStringValue & ") under the " & q.DisplayName & " answers (" & strAnswer & ") for Unit " & common.Windows(J).VisualIndicator, common)
                                    End If
                                End If
                            End If
                        End If
                    End If
                Next
            End If
        Next

    End Sub

#End Region

End Class
