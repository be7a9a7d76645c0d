' Checks every glass sub-unit of the current windows against limits on size, area, aspect ratio,
' tempering, thickness and laminate type, and reports each broken rule through
' AddWindowLimitation_Hard, _Soft, _ManufacturerNote or _Sizing_Overrideable. A first pass walks
' all units and their glass sub-units, classifies each unit through CSSharedFunctions predicates
' and question answers, and raises Boolean flags. Flags are only ever set in that pass, so a rule
' that trips on several panes still yields a single message. A second phase turns the flags into
' messages in a fixed order and then runs several self-contained whole-order scans: laminated hung
' sash, glass replacement, engineered glass, mulled door weight, panel shapes, placement tempering
' and mixed types. The second phase is skipped entirely when a stand-alone glass part names the
' "Other" custom vendor.
Imports WeltaRia

Partial Public Class CalcLimitations
  Inherits GeneratedScript_CalcLimitations

  ''' <summary>
  ''' Returns nothing: results leave only through the AddWindowLimitation_* calls. strOverrideSize
  ''' is never assigned here and is only handed on by reference to the overrideable sizing calls.
  ''' oSMG may be Nothing, which skips only the mitered-corner scan.
  ''' </summary>
  Private Sub CalculateLimitations_Glass(ByVal common As WeltaRia.VSACommon, ByVal oSMG As MullHelpers.SubMullGroup, ByRef strOverrideSize As String)
    '--------------------------------------------------
    '20090814	Added checks for Triple Glazing - Has to be cut in house
    '--------------------------------------------------

    'Glass Limitations
    'Determine if the Unit is a custom size unit and has triple glass
    'Note : This might need to change when/if we need to support these limitations for 
    'other unit products in the future.

    Dim PanelsWide As Single
    ' Width and height of the glass sub-unit under test, reassigned for every pane; the message
    ' texts treat these values as inches.
    Dim GlassMaxHeight, GlassMaxWidth As Single
    ' Glass area in square feet, width times height over 144; for example 48 by 60 gives 2880 /
    ' 144 = 20. Despite its name it feeds every area rule in this method, not only the
    ' single-glazed or laminated ones.
    Dim SingleGlazedLaminGlassWarrantyAbove As Single
    ' Aspect ratio of the pane, long side over short side, so 10 by 70 and 70 by 10 both give 7;
    ' for positive sizes it is at least 1.
    Dim TripleGlazedGlassWarrantyAbove As Single
    Dim oWindow As Window
    Dim strMessage As String

    ' Rule flags: each starts False, may be set True by any glass sub-unit in the first pass and
    ' is never cleared there, then decides one message after the loop. WarrantyAbove35 is later
    ' reused as a scratch flag for each whole-order scan.
    Dim WarrantyAbove35 As Boolean = False
    Dim WarrantyAbove45Tempered As Boolean = False
    Dim SingleGlazedWarrantyAbove19 As Boolean = False
    Dim WarrantyLaminatedGlassAbove65SqFt As Boolean = False
    Dim Warranty100LeftThenThreeMore1 As Boolean = False
    Dim Warranty100LeftThenThreeMore2 As Boolean = False
    Dim Warranty100LeftThenDeny As Boolean = False
    Dim WarningAvailabilty_1_8_Aquatex As Boolean = False
    Dim AnnealedDualPaneOffseCheck_ExceedTo15Q As Boolean = False
    Dim TemperdDualPaneOffseCheck_ExceedTo20Q As Boolean = False
    Dim LaminatedGlassHeavyToInstall As Boolean = False
    Dim WarrantyPVC As Boolean = False
    Dim WarrantyDenied As Boolean = False
    Dim WarningAbove128 As Boolean = False
    Dim WarrantyAbove30 As Boolean = False
    Dim WarrantyAbove15 As Boolean = False
    Dim Warranty1300Left As Boolean = False
    Dim DeniedTripleGlazing As Boolean = False
    Dim Warranty10LeftAndDenies20 As Boolean = False
    Dim VistaLuxeTripleGlazedAbove10 As Boolean = False
    Dim VistaLuxeTripleGlazedDeniedAbove15 As Boolean = False
    Dim AlterGlassInHouse As Boolean = False
    Dim TripleGlazedGlassSizingAbove30 As Boolean = False
    Dim WarningTripleGlazedItemAbove24 As Boolean = False
    Dim SoftLimWarnVistaLuxeTripleGlazing As Boolean = False
    Dim SoftLimWarnTripleGlazing84 As Boolean = False
    Dim WarrantyVOIDHungTempered_NotePCR9302 As Boolean = False

    ' One flag per laminate group of the Select Case below; each group has its own single-side
    ' length, both-sides length and area limits, and its own message.
    Dim WarrantyLaminatedGlass_Above16_Denied As Boolean = False
    Dim Denied16plusLaminatedGlass As Boolean = False
    Dim AfterThatDeniedLaminatedGlass As Boolean = False
    Dim After51pt5DeniedLaminatedGlass As Boolean = False
    Dim After40DeniedLaminatedGlass As Boolean = False
    Dim After35DeniedLaminatedGlass As Boolean = False
    Dim After16DeniedLaminatedGlass As Boolean = False
    Dim After50DeniedLaminatedGlass As Boolean = False
    Dim After33DeniedLaminatedGlass As Boolean = False
    Dim After22DeniedLaminatedGlass As Boolean = False
    Dim After24DeniedLaminatedGlass As Boolean = False
    Dim After22DeniedLaminatedGlass_42 As Boolean = False
    Dim After30_1_2DeniedLaminatedGlass As Boolean = False
    Dim After30_3_4DeniedLaminatedGlass As Boolean = False
    Dim After30_DeniedLaminatedGlass As Boolean = False
    Dim After30_5_8DeniedLaminatedGlass As Boolean = False
    Dim After50DeniedLaminatedGlass_120_82_Combo As Boolean = False
    Dim After50DeniedLaminatedGlass_142 As Boolean = False
    Dim After30DeniedLaminatedGlass As Boolean = False

    ' Classification of the current unit, recomputed for every glass sub-unit from the parent
    ' window, so values from a previous unit never carry over.
    Dim bFoundLaminated116Thick As Boolean
    Dim W78GlazedDecisionMade As Boolean
    Dim W138GlazedDecisionMade As Boolean
    Dim bIsVinyl As Boolean
    Dim bIsLatitude As Boolean
    Dim bIsWindquest As Boolean
    Dim bis4500 As Boolean
    Dim bCreateMessage As Boolean
    Dim bIsForgent As Boolean
    Dim bIsSlidingDoor As Boolean
    Dim bIsBarnSash As Boolean
    Dim bIsStandAloneComponentPartsScreen As Boolean
    Dim bIsStandAloneComponentPartsGlass As Boolean
    Dim bIsDoubleHung As Boolean
    Dim bIsSingleHung As Boolean
    Dim bIsPocketWindow As Boolean
    Dim Message As String = ""
    Dim bIsTripleGlazed As Boolean
    Dim GlassFrontBackEndValue As String
    Dim bValidateMulledgedCornersOnlyWithPost As Boolean

    '20100126 - Implementing Glass Limitations
    '20100127 - Implementing Glass Limitations for 1100 Replacement Items & Sash Windows

    'Exit if Custom Milenix Glass is selected. We need to override all Milenix Restrictions.
    Dim bIsGlassCustomMilenix As Boolean = False

    Dim i As Integer

    ' The outer loop goes over top-level units by index, and the inner loop visits each glass
    ' sub-unit returned by CommonConstants.FindSubUnits, so unit-level answers are read again for
    ' every pane.
    For i = 0 To common.Windows.Count - 1
      For Each oWindow In CommonConstants.FindSubUnits(common.Windows(i), "Glass")
        ' Sub-units with no glass entries are skipped entirely, including the hung-window and
        ' production checks further down.
        If oWindow.glass IsNot Nothing AndAlso oWindow.glass.Count > 0 Then

          Dim bIsCustomSizeUnit As Boolean
          ' Every predicate here takes the parent unit, not the glass sub-unit, so all panes of
          ' one unit share these results.
          bIsCustomSizeUnit = CSSharedFunctions.CC_IsCustomSizeUnit(common.Windows(i))
          bIsTripleGlazed = CSSharedFunctions.CC_IsTripleGlazed(common.Windows(i))
          W78GlazedDecisionMade = CSSharedFunctions.CC_Is78Thick(common.Windows(i))
          W138GlazedDecisionMade = CSSharedFunctions.CC_Is138Thick(common.Windows(i))
          bFoundLaminated116Thick = CSSharedFunctions.CC_Is118ThickDBL(common.Windows(i))
          bIsVinyl = CSSharedFunctions.CC_IsVinyl(common.Windows(i))
          bIsLatitude = CSSharedFunctions.CC_IsLatitude(common.Windows(i))
          bIsWindquest = CSSharedFunctions.CC_IsWindquest(common.Windows(i))
          bis4500 = CSSharedFunctions.CC_Is4500(common.Windows(i))
          bIsForgent = CSSharedFunctions.CC_IsForgent(common.Windows(i))
          bIsSlidingDoor = CSSharedFunctions.CC_IsSlidingDoor(common.Windows(i))
          bIsBarnSash = CSSharedFunctions.CC_IsBarnSash(common.Windows(i))
          bIsStandAloneComponentPartsScreen = CSSharedFunctions.CC_IsStandAloneComponentPartsScreen(common.Windows(i))
          bIsStandAloneComponentPartsGlass = CSSharedFunctions.CC_IsStandAloneComponentPartsGlass(common.Windows(i))
          bIsDoubleHung = CSSharedFunctions.CC_IsDoubleHung(common.Windows(i))
          bIsSingleHung = CSSharedFunctions.CC_IsSingleHung(common.Windows(i))
          bIsPocketWindow = CSSharedFunctions.CC_IsPocketWindow(common.Windows(i))
          Dim sUnitType As String
          sUnitType = CSSharedFunctions.GetQuestionCurrentBackEndValue(common.Windows(i), "Unit", "Unit Type", True, "")
          ' For field service units the Replacement Item answer takes the place of Unit Type; it
          ' is later compared with part-only answers such as Frame Only or Glass Only.
          If CSSharedFunctions.CC_IsFieldService(common.Windows(i)) Then
            sUnitType = CSSharedFunctions.GetQuestionCurrentBackEndValue(common.Windows(i), "Unit", "Replacement Item", True, "")
          End If
          Dim sTempGlass As String
          Dim sGlassThickness As String
          Dim sGlassType As String
          Dim sGlassTempered As String
          Dim sGlassPattern As String
          ' Glass and Glass Thickness come from the parent unit, while Glass Type, Tempered and
          ' Glass Pattern come from the pane itself, so panes of one unit can differ in type and
          ' tempering but not in glazing.
          sTempGlass = CSSharedFunctions.GetQuestionCurrentBackEndValue(common.Windows(i), "Glass", "Glass", True, "")
          sGlassThickness = CSSharedFunctions.GetQuestionCurrentBackEndValue(common.Windows(i), "Glass", "Glass Thickness", True, "")
          sGlassType = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Glass", "Glass Type", True, "")
          sGlassTempered = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Glass", "Tempered", True, "")
          sGlassPattern = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Glass", "Glass Pattern", True, "")

          GlassMaxWidth = oWindow.Width
          GlassMaxHeight = oWindow.Height
          SingleGlazedLaminGlassWarrantyAbove = GlassMaxWidth * GlassMaxHeight / 144
          TripleGlazedGlassWarrantyAbove = 0
          ' Dividing the long side by the short side keeps the ratio independent of orientation;
          ' one of the two branches always overwrites the 0 set above.
          If GlassMaxHeight > GlassMaxWidth Then
            TripleGlazedGlassWarrantyAbove = GlassMaxHeight / GlassMaxWidth
          Else
            TripleGlazedGlassWarrantyAbove = GlassMaxWidth / GlassMaxHeight
          End If

          Dim wt As WindowTypes
          wt = common.Windows(i).WindowType

          'Ensure that the next question is relevant to the type of unit selected
          If bIsStandAloneComponentPartsGlass = True Then
            GlassFrontBackEndValue = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Glass", "Custom Glass Type Vendor", True, "")

            ' Only stand-alone glass parts have the vendor question. An Other vendor sets the flag
            ' that suppresses every message after the loop. Exit For leaves only the inner pane
            ' loop, so the remaining units are still scanned, but their flags are never reported.
            If GlassFrontBackEndValue = "Other" Then
              'Exits if Custom Milenix Glass is selected. We need to override all Milenix Restrictions.
              bIsGlassCustomMilenix = True
              Exit For
            End If

          End If

          ' Main rule set: it runs only for units that are not barn sash, are not triple glazed,
          ' have glass according to both Glass Thickness and Glass, and are not stand-alone screen
          ' parts. The ElseIf branches cover custom-size barn sash, capped at 30 square feet, and
          ' three triple-glazed cases. A unit matching none of them gets only the checks after End
          ' If.
          If bIsBarnSash = False And bIsTripleGlazed = False And sGlassThickness <> "No Glass" And sTempGlass.Contains("No Glass") = False And bIsStandAloneComponentPartsScreen = False Then

            '20091014 - Set grilles to false
            Dim bIsGrillePresent As Boolean = False

            ' A grille application whose GAI equals 20 exempts the pane from every rule in this
            ' branch that tests bIsGrillePresent; a missing Grilleapp counts as no grille.
            If common.Windows(i).Grilleapp IsNot Nothing AndAlso common.Windows(i).Grilleapp.GAI = CDbl("20") Then
              bIsGrillePresent = True
            End If


            Dim bIsAbove40Sq As Boolean = False
            Dim bIsBothGreaterThan35Inches As Boolean = False
            'Evaluate Building Code/Engineering Calculations
            If (GlassMaxWidth >= 6 And GlassMaxHeight >= 11) Or (GlassMaxHeight >= 6 And GlassMaxWidth >= 11) Then
              bIsAbove40Sq = True
            End If

            ' Diagonal test: a pane passes when its diagonal reaches 18. For example, 5 by 20 has
            ' a diagonal of about 20.6 and passes here even though it failed the 6 by 11 test; the
            ' tempered minimum below denies only when both tests fail.
            If Math.Sqrt(GlassMaxWidth * GlassMaxWidth + GlassMaxHeight * GlassMaxHeight) >= 18 Then
              bIsBothGreaterThan35Inches = True
            End If



            ' Trips for non-tempered custom-size glass with a non-empty Tempered answer when the
            ' area exceeds 35 square feet or the ratio exceeds 6. For example, 60 by 90 is 37.5
            ' square feet, and 10 by 70 is 7:1. Single-glazed laminated panes and panes with
            ' grilles are exempt.
            If sGlassTempered <> "Yes" And sGlassTempered <> "" And _
                 (SingleGlazedLaminGlassWarrantyAbove > 35 Or TripleGlazedGlassWarrantyAbove > 6) And bIsCustomSizeUnit And _
                 Not (sGlassType.Contains("Lami") And sTempGlass = "Single Glazed") And Not bIsGrillePresent Then
              WarrantyAbove35 = True
            End If

            'Issue 25308 Glass square feet for tempered limited to 45
            If sGlassTempered <> "Yes" And sGlassTempered <> "" And _
                 SingleGlazedLaminGlassWarrantyAbove > 45 And Not (sGlassType.Contains("Lami") And sTempGlass = "Single Glazed") And Not bIsGrillePresent Then
              ' Same exemptions and Tempered condition as the rule above, but without the
              ' custom-size or ratio conditions: any such pane over 45 square feet must be
              ' tempered.
              WarrantyAbove45Tempered = True
            End If
            ' Single-glazed panes whose type does not contain Lami must be tempered above 19
            ' square feet; for example, 40 by 70 gives 2800 / 144 = 19.4 and trips.
            If sGlassTempered <> "Yes" And sGlassTempered <> "" And _
                 SingleGlazedLaminGlassWarrantyAbove > 19 And Not sGlassType.Contains("Lami") And sTempGlass = "Single Glazed" And Not bIsGrillePresent Then
              SingleGlazedWarrantyAbove19 = True
            End If
            ' These area caps split on CC_Is118ThickDBL. Without it, a pane over 80 square feet
            ' trips the first overrideable cap. With it, the cap is 92 for WindowType Vinyl and 89
            ' otherwise; the vinyl test here reads WindowType, not CC_IsVinyl.
            If SingleGlazedLaminGlassWarrantyAbove > 65 And Not bIsGrillePresent And Not bFoundLaminated116Thick Then
              WarrantyLaminatedGlassAbove65SqFt = True
            End If
            If SingleGlazedLaminGlassWarrantyAbove > 80 And Not bIsGrillePresent And Not bFoundLaminated116Thick Then
              Warranty100LeftThenThreeMore1 = True
            End If
            If SingleGlazedLaminGlassWarrantyAbove > 92 And Not bIsGrillePresent And bFoundLaminated116Thick And wt = WindowTypes.Vinyl Then
              Warranty100LeftThenDeny = True
            End If
            If SingleGlazedLaminGlassWarrantyAbove > 89 And Not bIsGrillePresent And bFoundLaminated116Thick And Not wt = WindowTypes.Vinyl Then
              Warranty100LeftThenThreeMore2 = True
            End If

            ' The pattern answer must match exactly, including the doubled quote for the inch
            ' mark; a match raises the overrideable availability notice whatever the pane size.
            If sGlassPattern = "1/8"" Aquatex" Then
              WarningAvailabilty_1_8_Aquatex = True
            End If

            ' For Offset/STC thickness, the annealed cap needs the exact answer No, while the
            ' tempered cap accepts any answer containing Yes. Because of ElseIf, a pane is judged
            ' by at most one of them; for example, 25 square feet annealed trips only the 15 cap.
            If sGlassThickness = "Offset/STC" Then
              If SingleGlazedLaminGlassWarrantyAbove > 15 And sGlassTempered = "No" Then
                AnnealedDualPaneOffseCheck_ExceedTo15Q = True
              ElseIf SingleGlazedLaminGlassWarrantyAbove > 20 And sGlassTempered.Contains("Yes") Then
                TemperdDualPaneOffseCheck_ExceedTo20Q = True
              End If
            End If

            'Issue 30488

            If CSSharedFunctions.CC_IsStandAloneComponentPartsGlass(oWindow) = False AndAlso _
               CSSharedFunctions.CC_IsLooseGlass(oWindow) = False AndAlso CSSharedFunctions.IsGlasstoHeavytoInstall(oWindow) = True Then

              LaminatedGlassHeavyToInstall = True
            End If

            ' Any unit for which CC_Is118ThickDBL holds gets the limited-warranty note, whatever
            ' its size.
            If bFoundLaminated116Thick Then WarrantyPVC = True

            ' Tempered glass is denied as too small only when both the 6 by 11 test and the
            ' diagonal test fail. For example, at 5 by 10 neither clause of the first test holds
            ' and the diagonal is about 11.2.
            If sGlassTempered = "Yes" And bIsAbove40Sq = False And bIsBothGreaterThan35Inches = False Then WarrantyDenied = True


            ' Laminate rules apply to any Glass Type containing Lami, which includes the 1/4 inch
            ' Laminated answer; panes with grilles are exempt.
            If sGlassType.Contains("Lami") And Not bIsGrillePresent Then

              ' Each Case lists the laminate codes that share one limit set, and codes not listed
              ' fall to Case Else with its 142 inch and 50 square foot limits. In these conditions
              ' And binds tighter than Or, so a clause such as width > 82 And height > 82 needs
              ' both sides over 82, while the single-side clauses need only one.
              Select Case sGlassType 'WindowGlassLaminatetype


                Case "Lami20", "Lami21", "Lami23", "Lami25", "Lami26", "Lami28", "Lami36", "Lami41", "Lami49", _
                     "Lami53", "Lami60", "Lami62", "Lami66", "Lami72", "Lami74", "Lami80", "Lami82"

                  If GlassMaxWidth > 84 Or GlassMaxHeight > 84 Or SingleGlazedLaminGlassWarrantyAbove > 16 Then WarrantyLaminatedGlass_Above16_Denied = True


                Case "Lami64"
                  If GlassMaxWidth > 84 Or GlassMaxHeight > 84 Or _
                     SingleGlazedLaminGlassWarrantyAbove > 16.5 Then Denied16plusLaminatedGlass = True

                Case "Lami34", "Lami67"
                  ' For example, a 90 by 60 pane misses the both-sides clause because 60 is not
                  ' over 82, and its 37.5 square feet are under 51.5, so no flag is set; 90 by 90
                  ' trips on both sides over 82.
                  If GlassMaxWidth > 142 Or GlassMaxHeight > 142 Or _
                     GlassMaxWidth > 82 And GlassMaxHeight > 82 Or _
                     SingleGlazedLaminGlassWarrantyAbove > 51.5 Then AfterThatDeniedLaminatedGlass = True

                Case "Lami44", "Lami58", "Lami70"
                  If GlassMaxWidth > 142 Or GlassMaxHeight > 142 Or _
                     GlassMaxWidth > 82 And GlassMaxHeight > 82 Or _
                     SingleGlazedLaminGlassWarrantyAbove > 50 Then After51pt5DeniedLaminatedGlass = True

                Case "Lami38-TE", "Lami68-TE"
                  If GlassMaxWidth > 113 Or GlassMaxHeight > 113 Or _
                     GlassMaxWidth > 60 And GlassMaxHeight > 60 Or _
                     SingleGlazedLaminGlassWarrantyAbove > 40 Then After40DeniedLaminatedGlass = True

                Case "Lami48"
                  If GlassMaxWidth > 140 Or GlassMaxHeight > 140 Or _
                     GlassMaxWidth > 82 And GlassMaxHeight > 82 Or _
                     SingleGlazedLaminGlassWarrantyAbove > 35 Then After35DeniedLaminatedGlass = True

                ' Chr(34) inserts a double quote, so this Case matches the answer 1/4" Laminated,
                ' the same text that is written with doubled quotes in the hung-unit scan later.
                Case "1/4" & Chr(34) & " Laminated", "Lami1", "Lami5", "Lami6", "Lami7", "Lami8", "Lami9", "Lami10", _
                "Lami11", "Lami16", "Lami17", "Lami19", "Lami46", "Lami46-TE", "Lami81"
                  If GlassMaxWidth > 120 Or GlassMaxHeight > 120 Or _
                     SingleGlazedLaminGlassWarrantyAbove > 50 Then After16DeniedLaminatedGlass = True

                Case "Lami12", "Lami15", "Lami50"
                  If GlassMaxWidth > 140 Or GlassMaxHeight > 140 Or _
                     SingleGlazedLaminGlassWarrantyAbove > 50 Then After50DeniedLaminatedGlass = True

                Case "Lami83"
                  If GlassMaxWidth > 140 Or GlassMaxHeight > 140 Or _
                     SingleGlazedLaminGlassWarrantyAbove > 33 Then After33DeniedLaminatedGlass = True

                Case "Lami29-TE", "Lami40", "Lami42", "Lami54", "Lami61", "Lami69", "Lami73", "Lami36-TE", "Lami80-TE"
                  If GlassMaxWidth > 84 Or GlassMaxHeight > 84 Or _
                     GlassMaxWidth > 41 And GlassMaxHeight > 41 Or _
                     SingleGlazedLaminGlassWarrantyAbove > 22 Then After22DeniedLaminatedGlass = True

                Case "Lami22"
                  If GlassMaxWidth > 87 Or GlassMaxHeight > 87 Or _
                     GlassMaxWidth > 41 And GlassMaxHeight > 41 Or _
                     SingleGlazedLaminGlassWarrantyAbove > 24 Then After24DeniedLaminatedGlass = True

                Case "Lami71"
                  If GlassMaxWidth > 84 Or GlassMaxHeight > 84 Or _
                     GlassMaxWidth > 42.5 And GlassMaxHeight > 42.5 Or _
                     SingleGlazedLaminGlassWarrantyAbove > 22 Then After22DeniedLaminatedGlass_42 = True

                Case "Lami24", "Lami37", "Lami43", "Lami55", "Lami56", "Lami57", "Lami63", "Lami85"
                  If GlassMaxWidth > 96 Or GlassMaxHeight > 96 Or _
                     SingleGlazedLaminGlassWarrantyAbove > 24 Then After30_1_2DeniedLaminatedGlass = True

                Case "Lami85-TE"
                  If GlassMaxWidth > 106 Or GlassMaxHeight > 106 Or _
                     GlassMaxWidth > 57 And GlassMaxHeight > 57 Or _
                     SingleGlazedLaminGlassWarrantyAbove > 30 Then After30_3_4DeniedLaminatedGlass = True

                Case "Lami43-TE", "Lami55-TE", "Lami56-TE", "Lami57-TE"
                  If GlassMaxWidth > 96 Or GlassMaxHeight > 96 Or _
                     GlassMaxWidth > 57 And GlassMaxHeight > 57 Or _
                     SingleGlazedLaminGlassWarrantyAbove > 30 Then After30_DeniedLaminatedGlass = True

                Case "Lami47"
                  If GlassMaxWidth > 91 Or GlassMaxHeight > 91 Or _
                     GlassMaxWidth > 48 And GlassMaxHeight > 48 Or _
                     SingleGlazedLaminGlassWarrantyAbove > 30 Then After30_5_8DeniedLaminatedGlass = True

                Case "Lami81-TE"
                  If GlassMaxWidth > 120 Or GlassMaxHeight > 120 Or _
                     GlassMaxWidth > 82 And GlassMaxHeight > 82 Or _
                     SingleGlazedLaminGlassWarrantyAbove > 50 Then After50DeniedLaminatedGlass_120_82_Combo = True

                ' Here the last clause groups as area over 25 And a side over 106. For example,
                ' 108 by 34 is 25.5 square feet with a side over 106, so it trips although it is
                ' under the 30 square foot cap and both other length limits.
                Case "Lami27", "Lami30", "Lami35", "Lami45", "Lami65", "Lami84"
                  If GlassMaxWidth > 109 Or GlassMaxHeight > 109 Or _
                     GlassMaxWidth > 57 And GlassMaxHeight > 57 Or _
                     SingleGlazedLaminGlassWarrantyAbove > 30 Or _
                     SingleGlazedLaminGlassWarrantyAbove > 25 And _
                     (GlassMaxWidth > 106 Or GlassMaxHeight > 106) Then After30DeniedLaminatedGlass = True

                Case Else
                  If GlassMaxWidth > 142 Or GlassMaxHeight > 142 Or _
                     SingleGlazedLaminGlassWarrantyAbove > 50 Then After50DeniedLaminatedGlass_142 = True

              End Select
            End If

            ' Tint rule: a Glass Type containing Grey or Bronze, or exactly Green or the quoted
            ' Graylite answer, may not exceed 128 on either side.
            If (sGlassType.Contains("Grey") Or sGlassType.Contains("Bronze") Or sGlassType = "Green" Or sGlassType = "1/4"" Graylite 14") And Not bIsGrillePresent Then
              If GlassMaxWidth > 128 Or GlassMaxHeight > 128 Then WarningAbove128 = True
            End If

          ElseIf (bIsCustomSizeUnit And bIsBarnSash And Not bIsTripleGlazed) Then
            'Issue 24190 - Limit Barnsash up to 30 sqft Only
            If SingleGlazedLaminGlassWarrantyAbove > 30 Then WarrantyAbove30 = True

          ElseIf bIsTripleGlazed And (bIsForgent Or bis4500 And bIsSlidingDoor) Then
            'Issue 30468 Denied 4500 / Vinyl slider Issue 30468
            If bIsSlidingDoor And bis4500 Then
              ' This branch is entered for triple glazing when CC_IsForgent holds, or when the
              ' unit is both 4500 and a sliding door, since And binds before Or. A 4500 slider is
              ' capped only at 30 square feet, and its caps are checked instead of the ones below.
              If SingleGlazedLaminGlassWarrantyAbove > 30 Then DeniedTripleGlazing = True
            ElseIf SingleGlazedLaminGlassWarrantyAbove > 16 And sGlassTempered <> "Yes" Or _
                   SingleGlazedLaminGlassWarrantyAbove > 22 And sGlassTempered = "Yes" Or _
                   GlassMaxWidth > 41 And GlassMaxHeight > 41 And sGlassTempered = "Yes" Then
              ' For the other case the cap is 16 square feet unless Tempered is exactly Yes, then
              ' 22, and tempered glass also trips with both sides over 41. For example, 50 by 50
              ' tempered is 17.4 square feet, under 22, but still trips on the sides.
              Warranty10LeftAndDenies20 = True
            End If

            'Triple Glazing Will Be Constructed In House
          ElseIf bIsTripleGlazed And W78GlazedDecisionMade Then
            ' For units where CC_Is78Thick holds, non-tempered glass with a non-empty Tempered
            ' answer voids the warranty above 15 square feet, or above 13 when the ratio exceeds
            ' 2. For example, 24 by 80 is 13.3 square feet at 3.3:1 and trips.
            If sGlassTempered <> "Yes" And sGlassTempered <> "" And _
               (SingleGlazedLaminGlassWarrantyAbove > 15 Or TripleGlazedGlassWarrantyAbove > 2 And SingleGlazedLaminGlassWarrantyAbove > 13) Then _
              VistaLuxeTripleGlazedAbove10 = True


            ' This hard cap does not require a Tempered answer: an empty answer counts as not Yes
            ' and is capped at 15 square feet like annealed glass, against 20 for Yes.
            If SingleGlazedLaminGlassWarrantyAbove > 15 And sGlassTempered <> "Yes" Or _
               SingleGlazedLaminGlassWarrantyAbove > 20 And sGlassTempered = "Yes" Then VistaLuxeTripleGlazedDeniedAbove15 = True

          ElseIf bIsTripleGlazed And W138GlazedDecisionMade Then
            ' For units where CC_Is138Thick holds, the same form of rule uses 35 square feet, or
            ' 29 with a ratio over 2. The overrideable 60 square foot cap applies whenever a
            ' Tempered answer exists.
            If sGlassTempered <> "Yes" And sGlassTempered <> "" And _
               (SingleGlazedLaminGlassWarrantyAbove > 35 Or TripleGlazedGlassWarrantyAbove > 2 And SingleGlazedLaminGlassWarrantyAbove > 29) Then _
            AlterGlassInHouse = True
            If SingleGlazedLaminGlassWarrantyAbove > 60 And sGlassTempered <> "" Then TripleGlazedGlassSizingAbove30 = True
          End If

          ' This check and the ones below run for every pane, whichever branch above was taken.
          ' AndAlso groups last here, so the area test applies only to triple-glazed units where
          ' CC_IsWindquest holds.
          If bIsWindquest And bIsTripleGlazed AndAlso SingleGlazedLaminGlassWarrantyAbove > 24 Then
            WarningTripleGlazedItemAbove24 = True
          End If

          ' For CC_IsLatitude units the triple-glazed side limits depend on the exact Tempered
          ' answer: both sides over 82 with No, or both over 84 with Yes; an empty answer trips
          ' neither.
          If bIsLatitude Then
            If GlassMaxWidth > 82 And GlassMaxHeight > 82 And bIsTripleGlazed And sGlassTempered = "No" Then
              SoftLimWarnVistaLuxeTripleGlazing = True
            ElseIf GlassMaxWidth > 84 And GlassMaxHeight > 84 And bIsTripleGlazed And sGlassTempered = "Yes" Then
              SoftLimWarnTripleGlazing84 = True
            End If
          End If

          'Single Hung & Pocket Window
          If (bIsDoubleHung Or bIsSingleHung Or bIsPocketWindow) AndAlso _
             sGlassTempered.Contains("Yes") AndAlso _
             sTempGlass <> "Single Glazed" Then

            ' Applies to hung and pocket units whose Tempered answer contains Yes and that are not
            ' single glazed. They continue only for types without Lami or types spelled out as
            ' Laminated, so the 1/4 inch Laminated answer passes but a coded Lami type stops here.
            If sGlassType.Contains("Lami") = False OrElse sGlassType.Contains("Laminated") = True Then
              ' Comparing the two Booleans with <> acts as exclusive or: it is true when both
              ' sides exceed 36 but not both exceed 41. For example, 40 by 40 gives True <> False
              ' and continues, while 45 by 45 gives True <> True and stops, as does 30 by 60. The
              ' resolved unit type must also be one of the four part-only answers.
              If (GlassMaxWidth > 36 And GlassMaxHeight > 36) <> (GlassMaxWidth > 41 And GlassMaxHeight > 41) AndAlso _
                 (sUnitType = "Frame Only" Or sUnitType = "Sash Only" Or _
                  sUnitType = "Glass Only" Or sUnitType = "Jambliner Only") Then

                'Warranty Void if Year = 2019 and Month = 8
                Dim sProduction As String = CommonConstants.GetQuestionCurrentBackEndValue(common.Windows(i), "Unit", "Production", True, "")
                ' These defaults lie outside any real month and year, so a missing group, question
                ' or answer can never match the production period tested below.
                Dim YearProduced As Single = 9999
                Dim MonthProduced As Single = 99
                ' The Unit group and its Year Produced and Month Produced questions are each
                ' checked for Nothing before use, and FloatValue of the current answer supplies
                ' the number.
                Dim oQuestionGroup As QuestionGroup = common.Windows(i).QuestionGroups("Unit")
                If oQuestionGroup IsNot Nothing Then
                  Dim oYearQuestion As Question = oQuestionGroup.Questions("Year Produced")
                  If oYearQuestion IsNot Nothing AndAlso oYearQuestion.CurrentAnswer IsNot Nothing Then
                    YearProduced = oYearQuestion.CurrentAnswer.FloatValue
                  End If
                  Dim oMonthQuestion As Question = oQuestionGroup.Questions("Month Produced")
                  If oMonthQuestion IsNot Nothing AndAlso oMonthQuestion.CurrentAnswer IsNot Nothing Then
                    MonthProduced = oMonthQuestion.CurrentAnswer.FloatValue
                  End If
                End If

                ' The soft note needs all three conditions together: Production answered
                ' Historical, plus the exact month and year tested here.
                If sProduction = "Historical" AndAlso MonthProduced = 8 AndAlso YearProduced = 2019 Then
                  WarrantyVOIDHungTempered_NotePCR9302 = True
                End If

              End If
            End If
          End If
        End If
      Next oWindow
    Next i

    ' Everything below runs only when no stand-alone glass part chose the Other vendor; otherwise
    ' this method adds no limitation at all. Messages follow this fixed order, not the order in
    ' which panes tripped the flags.
    If bIsGlassCustomMilenix = False Then

      ' 20080612 - Changed wording of warning
      If WarrantyAbove35 = True Then
        AddWindowLimitation_ManufacturerNote("Unit warranty is VOID with glass NOT tempered exceeding 35 square feet and/or 6:1 glass ratio.", common)
      End If

      If WarrantyAbove45Tempered = True Then
        AddWindowLimitation_Hard("Glass exceeding 45 square feet must be tempered.", common)
      End If

      ' Area caps, the pattern notice and the triple-glazing caps go through the overrideable call
      ' with strOverrideSize, while most type and laminate rules use AddWindowLimitation_Hard.
      ' Changing which method a flag calls changes how that limitation is reported, not whether it
      ' is detected.
      If Warranty100LeftThenThreeMore1 = True Then
        strMessage = "Glass cannot exceed 80 square feet."
        AddWindowLimitation_Sizing_Overrideable(strMessage, common, strOverrideSize)
      End If

      If Warranty100LeftThenDeny = True Then
        strMessage = "Glass cannot exceed 92 square feet."
        AddWindowLimitation_Sizing_Overrideable(strMessage, common, strOverrideSize)
      End If

      If Warranty100LeftThenThreeMore2 = True Then
        strMessage = "Glass cannot exceed 89 square feet."
        AddWindowLimitation_Sizing_Overrideable(strMessage, common, strOverrideSize)
      End If

      If SingleGlazedWarrantyAbove19 = True Then
        AddWindowLimitation_Hard("Single Glazed glass exceeding 19 square feet must be tempered.", common)
      End If

      If WarningAbove128 = True Then
        AddWindowLimitation_Hard("Tinted glass size cannot exceed 128"".", common)
      End If

      If WarrantyAbove30 = True Then
        AddWindowLimitation_ManufacturerNote("Unit warranty is VOID with glass exceeding 30 square feet.", common)
      End If

      If VistaLuxeTripleGlazedAbove10 Then
        AddWindowLimitation_ManufacturerNote("Unit warranty is VOID with glass NOT tempered exceeding 15 square feet and/or 2:1 glass ratio up to 13 square feet.", common)
      End If

      If AlterGlassInHouse Then
        AddWindowLimitation_ManufacturerNote("Unit warranty is VOID with glass NOT tempered exceeding 35 square feet and/or 2:1 glass ratio up to 29 square feet.", common)
      End If

      If SoftLimWarnVistaLuxeTripleGlazing Then
        AddWindowLimitation_Hard("Glass size cannot exceed 82"" x 82""", common)
      End If

      If SoftLimWarnTripleGlazing84 Then
        AddWindowLimitation_Hard("Glass size cannot exceed 84"" x 84""", common)
      End If

      If LaminatedGlassHeavyToInstall Then
        AddWindowLimitation_ManufacturerNote("Glass weight is over the maximum to be installed in the unit. Glass will be shipped loose to be installed in the field.", common)
      End If

      If WarrantyPVC = True Then
        AddWindowLimitation_ManufacturerNote("Glass will carry a limited warranty.", common)
      End If

      If WarrantyDenied = True Then
        AddWindowLimitation_Hard("Glass size for tempered glass is below the minimum 6"" x 11""", common)
      End If

      If VistaLuxeTripleGlazedDeniedAbove15 = True Then
        AddWindowLimitation_Hard("Triple Glazed Glass Thickness is not available for glass exceeding 15 square feet annealed, 20 square feet tempered.", common)
      End If

      If TripleGlazedGlassSizingAbove30 Then
        strMessage = "Triple Glazed Glass exceeds the 60 square foot maximum."
        AddWindowLimitation_Sizing_Overrideable(strMessage, common, strOverrideSize)
      End If

      If WarningAvailabilty_1_8_Aquatex Then
        strMessage = "1/8"" Aquatex has been discountinued per Product Bulletin #806 dated 9/1/17 and will only be available, depending upon size, while supplies last."
        AddWindowLimitation_Sizing_Overrideable(strMessage, common, strOverrideSize)
      End If

      If Warranty10LeftAndDenies20 Then
        strMessage = "Triple Glazed Glass Thickness is not available for glass exceeding 16 square feet annealed, 22 square feet tempered, or when tempered glass width and height are over 41"" maximum length."
        AddWindowLimitation_Sizing_Overrideable(strMessage, common, strOverrideSize)
      End If

      If DeniedTripleGlazing Then
        strMessage = "Triple Glazed Glass exceeds the 30 square foot maximum."
        AddWindowLimitation_Sizing_Overrideable(strMessage, common, strOverrideSize)
      End If

      If WarningTripleGlazedItemAbove24 Then
        AddWindowLimitation_Hard("Glass square footage is over 24 square foot maximum.", common)
      End If

      If WarrantyLaminatedGlass_Above16_Denied = True Then
        AddWindowLimitation_Hard("Laminated glass width and/or height is over 84"" maximum length and/or square footage is over 16 square foot maximum.", common)
      End If

      If Denied16plusLaminatedGlass = True Then
        AddWindowLimitation_Hard("Laminated glass width and/or height is over 84"" maximum length and/or square footage is over 16.5 square foot maximum.", common)
      End If

      If AfterThatDeniedLaminatedGlass = True Then
        AddWindowLimitation_Hard("Laminated glass width and/or height is over 142"" maximum length and/or glass width and height are over 82"" maximum length and/or square footage is over 51.5 square foot maximum.", common)
      End If

      If After51pt5DeniedLaminatedGlass = True Then
        AddWindowLimitation_Hard("Laminated glass width and/or height is over 142"" maximum length and/or glass width and height are over 82"" maximum length and/or square footage is over 50 square foot maximum.", common)
      End If

      If After40DeniedLaminatedGlass = True Then
        AddWindowLimitation_Hard("Laminated glass width and/or height is over 113"" maximum length and/or glass width and height are over 60"" maximum length and/or square footage is over 40 square foot maximum.", common)
      End If

      If After35DeniedLaminatedGlass = True Then
        AddWindowLimitation_Hard("Laminated glass width and/or height is over 140"" maximum length and/or glass width and height are over 82"" maximum length and/or square footage is over 35 square foot maximum.", common)
      End If

      If After16DeniedLaminatedGlass = True Then
        AddWindowLimitation_Hard("Laminated glass width and/or height is over 120"" maximum length and/or square footage is over 50 square foot maximum.", common)
      End If

      If After50DeniedLaminatedGlass = True Then
        AddWindowLimitation_Hard("Laminated glass width and/or height is over 140"" maximum length and/or square footage is over 50 square foot maximum.", common)
      End If

      If After33DeniedLaminatedGlass = True Then
        AddWindowLimitation_Hard("Laminated glass width and/or height is over 140"" maximum length and/or square footage is over 33 square foot maximum.", common)
      End If

      If After22DeniedLaminatedGlass = True Then
        AddWindowLimitation_Hard("Laminated glass width and/or height is over 84"" maximum length and/or glass width and height are over 41"" maximum length and/or square footage is over 22 square foot maximum.", common)
      End If

      If After24DeniedLaminatedGlass = True Then
        AddWindowLimitation_Hard("Laminated glass width and/or height is over 87"" maximum length and/or glass width and height are over 41"" maximum length and/or square footage is over 24 square foot maximum.", common)
      End If

      If After22DeniedLaminatedGlass_42 = True Then
        AddWindowLimitation_Hard("Laminated glass width and/or height is over 84"" maximum length and/or glass width and height are over 42 1/2"" maximum length and/or square footage is over 22 square foot maximum.", common)
      End If

      If After30_1_2DeniedLaminatedGlass = True Then
        AddWindowLimitation_Hard("Laminated glass width and/or height is over 96"" maximum length and/or square footage is over 24 square foot maximum.", common)
      End If

      If After30_3_4DeniedLaminatedGlass = True Then
        AddWindowLimitation_Hard("Laminated glass width and/or height is over 106"" maximum length and/or glass width and height are over 57"" maximum length and/or square footage is over 30 square foot maximum.", common)
      End If

      If After30_DeniedLaminatedGlass = True Then
        AddWindowLimitation_Hard("Laminated glass width and/or height is over 96"" maximum length and/or glass width and height are over 57"" maximum length and/or square footage is over 30 square foot maximum.", common)
      End If

      If After30_5_8DeniedLaminatedGlass = True Then
        AddWindowLimitation_Hard("Laminated glass width and/or height is over 91"" maximum length and/or glass width and height are over 48"" maximum length and/or square footage is over 30 square foot maximum.", common)
      End If

      If After50DeniedLaminatedGlass_120_82_Combo = True Then
        AddWindowLimitation_Hard("Laminated glass width and/or height is over 120"" maximum length and/or glass width and height are over 82"" maximum length and/or square footage is over 50 square foot maximum.", common)
      End If

      If After50DeniedLaminatedGlass_142 = True Then
        AddWindowLimitation_Hard("Laminated glass width and/or height is over 142"" maximum length and/or square footage is over 50 square foot maximum.", common)
      End If

      If After30DeniedLaminatedGlass = True Then
        AddWindowLimitation_Hard("Laminated glass width and/or height is over 109"" maximum length and/or glass width and height are over 57"" maximum length and/or square footage is over 30 square foot maximum and/or square footage is over 25 square foot maximum when glass width and/or height is over 106"".", common)
      End If

      If AnnealedDualPaneOffseCheck_ExceedTo15Q Then
        AddWindowLimitation_Hard("Sizing Limitation: Annealed Dual Pane Offse/STC glass is not available for glass exceeding 15 square feet", common)
      End If

      If TemperdDualPaneOffseCheck_ExceedTo20Q Then
        AddWindowLimitation_Hard("Sizing Limitation: Tempered Dual Pane Offse/STC glass is not available for glass exceeding 20 square feet", common)
      End If

      If WarrantyVOIDHungTempered_NotePCR9302 Then

        Message = "Note: Based on the Month and Year selected, the Tempered Glass make up increased on PCR5269. This will have an effect on Balances used in supporting the Sash. Please use Engineered Glass option in order to dicate glass thinkness if necessary."

        AddWindowLimitation_Soft(Message, common)
      End If

      '1/4" Laminated glass on hung units and sash kits
      bCreateMessage = False
      ' WarrantyAbove35 was already reported above, so from here it is reused as a scratch flag
      ' for each whole-order scan and cleared before each one. This reuse depends on the
      ' flag-to-message block running first.
      WarrantyAbove35 = False
      ' bCreateMessage is shared by all three sub-checks and all units, so at most one message
      ' comes out of this whole loop, and the first sub-check that trips decides whether it is
      ' hard or overrideable.
      For j As Integer = 0 To common.Windows.Count - 1
        Dim sLaminatedMessage As String = ""
        Dim sModel As String
        Dim SubWidth, SubHeight, SubSqFt As Single
        Dim sSubGlassType As String
        sModel = CSSharedFunctions.GetQuestionCurrentBackEndValue(common.Windows(j), "Unit", "Model", True, "")

        If (CSSharedFunctions.CC_IsDoubleHung(common.Windows(j)) Or CSSharedFunctions.CC_IsSingleHung(common.Windows(j)) Or CSSharedFunctions.CC_IsSashKit(common.Windows(j))) And sModel = "Traditional" Then
          For Each oSubUnit As Window In common.Windows(j).SubUnits
            If oSubUnit.glass IsNot Nothing AndAlso oSubUnit.glass.Count > 0 Then
              sSubGlassType = CSSharedFunctions.GetQuestionCurrentBackEndValue(oSubUnit, "Glass", "Glass Type", True, "")
              SubWidth = oSubUnit.Width
              SubHeight = oSubUnit.Height
              ' Area here has 0.0625 square feet deducted before comparing; for example, 30 by 32
              ' gives 6.667 minus 0.0625 = 6.604, just over the 6.6 cap.
              SubSqFt = CSng(SubWidth * SubHeight / 144 - 0.0625)
              If SubSqFt > 6.6 And sSubGlassType = "1/4"" Laminated" Then
                sLaminatedMessage = "1/4"" Laminated Glass square footage cannot exceed 6.6 sq. ft."
                WarrantyAbove35 = True
              End If
            End If
            ' The flag and bCreateMessage become true at the same sub-unit, so the message is
            ' added where it was found, and later matches in any unit add nothing more.
            If WarrantyAbove35 And Not bCreateMessage Then
              bCreateMessage = True
              AddWindowLimitation_Hard(sLaminatedMessage, common)
            End If
          Next
        End If

        If (CSSharedFunctions.CC_IsDoubleHung(common.Windows(j)) Or CSSharedFunctions.CC_IsSingleHung(common.Windows(j)) Or CSSharedFunctions.CC_IsSashKit(common.Windows(j))) And sModel = "Sterling" Then
          For Each oSubUnit As Window In common.Windows(j).SubUnits
            If oSubUnit.glass IsNot Nothing AndAlso oSubUnit.glass.Count > 0 Then
              sSubGlassType = CSSharedFunctions.GetQuestionCurrentBackEndValue(oSubUnit, "Glass", "Glass Type", True, "")
              SubWidth = oSubUnit.Width
              SubHeight = oSubUnit.Height
              SubSqFt = CSng(SubWidth * SubHeight / 144 - 0.0625)
              ' The Sterling model uses a 10 square foot cap and reports through the overrideable
              ' call instead of a hard limitation.
              If SubSqFt > 10 And sSubGlassType = "1/4"" Laminated" Then
                sLaminatedMessage = "1/4"" Laminated Glass square footage cannot exceed 10 sq. ft."
                WarrantyAbove35 = True
              End If
            End If
            If WarrantyAbove35 And Not bCreateMessage Then
              bCreateMessage = True
              AddWindowLimitation_Sizing_Overrideable(sLaminatedMessage, common, strOverrideSize)
            End If
          Next
        End If

        ' This sub-check applies to every hung or sash kit unit whatever its model. It keys on the
        ' Laminate which Pane answer Both Panes rather than on Glass Type, with an 8.5 square foot
        ' cap after the same 0.0625 deduction.
        If CSSharedFunctions.CC_IsDoubleHung(common.Windows(j)) Or CSSharedFunctions.CC_IsSingleHung(common.Windows(j)) Or CSSharedFunctions.CC_IsSashKit(common.Windows(j)) Then
          For Each oSubUnit As Window In common.Windows(j).SubUnits
            If oSubUnit.glass IsNot Nothing AndAlso oSubUnit.glass.Count > 0 Then
              Dim sLaminatePane As String
              sLaminatePane = CSSharedFunctions.GetQuestionCurrentBackEndValue(oSubUnit, "Glass", "Laminate which Pane", True, "")
              SubWidth = oSubUnit.Width
              SubHeight = oSubUnit.Height
              SubSqFt = CSng(SubWidth * SubHeight / 144 - 0.0625)
              If SubSqFt > 8.5 And sLaminatePane = "Both Panes" Then
                sLaminatedMessage = "1/4"" Laminated Glass square footage cannot exceed 8.5 sq. ft."
                WarrantyAbove35 = True
              End If
            End If
            If WarrantyAbove35 And Not bCreateMessage Then
              bCreateMessage = True
              AddWindowLimitation_Hard(sLaminatedMessage, common)
            End If
          Next
        End If
      Next

      'Replacement of laminated glass
      WarrantyAbove35 = False
      ' Each unit that is a stand-alone glass part, or answers Glass Only for Unit Type or
      ' Replacement Item, is searched for a Lami type other than the 1/4 inch Laminated answer;
      ' the first match ends the search.
      For j As Integer = 0 To common.Windows.Count - 1
        Dim sItemUnitType As String
        Dim sReplacementItem As String
        sItemUnitType = CSSharedFunctions.GetQuestionCurrentBackEndValue(common.Windows(j), "Unit", "Unit Type", True, "")
        sReplacementItem = CSSharedFunctions.GetQuestionCurrentBackEndValue(common.Windows(j), "Unit", "Replacement Item", True, "")
        If CSSharedFunctions.CC_IsStandAloneComponentPartsGlass(common.Windows(j)) Or sItemUnitType = "Glass Only" Or sReplacementItem = "Glass Only" Then
          ' The glass sub-units are copied into a WindowList before the scan. The inner Exit For
          ' leaves the pane scan, and the test after it leaves the unit loop.
          Dim oGlassList As WindowList = New WindowList()
          For Each oGlass As Window In CommonConstants.FindSubUnits(common.Windows(j), "Glass")
            oGlassList.Add(oGlass)
          Next
          For Each oGlass As Window In oGlassList
            Dim sItemGlassType As String
            sItemGlassType = CSSharedFunctions.GetQuestionCurrentBackEndValue(oGlass, "Glass", "Glass Type", True, "")
            If sItemGlassType.Contains("Lami") And Not sItemGlassType = "1/4"" Laminated" Then
              WarrantyAbove35 = True
              Exit For
            End If
          Next
          If WarrantyAbove35 Then Exit For
        End If
      Next
      If WarrantyAbove35 Then
        AddWindowLimitation_ManufacturerNote("Replacement of laminated glass intended for use in impact units is NOT recommended.  Please replace entire sash for a sash set or unit for a direct set.", common)
      End If

      'Engineered glass
      WarrantyAbove35 = False
      ' Any direct sub-unit of any unit answering Yes to Engineered Glass adds one soft note. This
      ' reads oUnit.SubUnits directly rather than FindSubUnits, and the first match ends both
      ' loops.
      For Each oUnit As Window In common.Windows
        If oUnit.SubUnits.Count <> 0 Then
          For Each oSubUnit As Window In oUnit.SubUnits
            If CSSharedFunctions.GetQuestionCurrentBackEndValue(oSubUnit, "Glass", "Engineered Glass", True, "") = "Yes" Then
              WarrantyAbove35 = True
              Exit For
            End If
          Next
          If WarrantyAbove35 Then Exit For
        End If
      Next
      If WarrantyAbove35 Then
        AddWindowLimitation_Soft("Note: Engineered glass is provided without any limitations or validations.  Please be sure to confirm combinations/selections with Glass Dept. for availability from supplier.", common)
      End If

      'Triple glazed glass on VistaLuxe AL component parts
      WarrantyAbove35 = False
      ' Stand-alone glass parts whose minimum DP rating answer is the tested AL series, and whose
      ' glass is triple glazed at the 1 7/16 inch fractional thickness, raise a soft warning.
      ' There is no Exit For, so all units are read.
      For Each oUnit As Window In common.Windows
        If CSSharedFunctions.CC_IsStandAloneComponentPartsGlass(oUnit) Then
          Dim sDPRating As String
          Dim sPartThickness As String
          Dim sFractionalThickness As String
          sDPRating = CSSharedFunctions.GetQuestionCurrentBackEndValue(oUnit, "Component Parts", "Minimum DP Rating For Glass", True, "")
          If sDPRating = "VistaLuxe AL" Then
            sPartThickness = CSSharedFunctions.GetQuestionCurrentBackEndValue(oUnit, "Glass", "Glass Thickness", True, "")
            sFractionalThickness = CSSharedFunctions.GetQuestionCurrentBackEndValue(oUnit, "Glass", "Fractional Glass Thickness", True, "")
            If sPartThickness = "Triple Glazed" And sFractionalThickness = "1 7/16""" Then
              WarrantyAbove35 = True
            End If
          End If
        End If
      Next
      If WarrantyAbove35 Then
        AddWindowLimitation_Soft("WARNING: Triple Glazed 1 7/16"" Glass cannot be used for VistaLuxe AL MultiSlide Units.", common)
      End If

      'Mitered corners without a post
      WarrantyAbove35 = False
      ' With no sub-mull group the scan is skipped. Otherwise the first WID for which
      ' CC_IsMiteredCornerWithoutPost holds raises the note that the customer supplies the glass.
      If oSMG IsNot Nothing Then
        bValidateMulledgedCornersOnlyWithPost = False
        For Each oMullWindow As AWindow In oSMG.WIDs
          If CSSharedFunctions.CC_IsMiteredCornerWithoutPost(oMullWindow) Then
            WarrantyAbove35 = True
            Exit For
          End If
        Next
      End If
      If WarrantyAbove35 Then
        AddWindowLimitation_ManufacturerNote("Milenix does not supply glass on Mitered Corner Units without a Post. Glass to be supplied by the Customer.", common)
      End If

      'Glass weight mulled above a double door
      WarrantyAbove35 = False
      ' Only exterior doors where CC_IsVistaLuxe holds and that are two panels wide are weighed.
      ' PanelsWide falls back to 0 when the unit has no parent windowset or no Number of Panels
      ' Wide question, so such units never match 2.
      For j As Integer = 0 To common.Windows.Count - 1
        PanelsWide = 0
        If common.Windows(j).ParentWindowset IsNot Nothing AndAlso common.Windows(j).ParentWindowset.LayoutQuestions("Number of Panels Wide") IsNot Nothing Then
          PanelsWide = common.Windows(j).ParentWindowset.LayoutQuestions("Number of Panels Wide").CurrentFloatValue
        End If
        If CSSharedFunctions.CC_IsVistaLuxe(common.Windows(j)) And CSSharedFunctions.CC_IsExteriorDoor(common.Windows(j)) And PanelsWide = 2 Then
          Dim TotalGlassWeight As Single
          Dim oMulledAboveList As WindowList
          TotalGlassWeight = 0
          oMulledAboveList = New WindowList()
          ' GetWindowsMulledAbove fills the list, and the CalculateGlassWeight custom values of
          ' all glass sub-units above one door are summed. The total restarts for each door, so
          ' doors are judged separately; for example, 120 plus 90 over one door gives 210 and
          ' trips.
          GetWindowsMulledAbove(common.Windows(j), oMulledAboveList)
          For Each oMulledWindow As AWindow In oMulledAboveList
            Dim oGlassList As WindowList = New WindowList()
            For Each oGlass As Window In CommonConstants.FindSubUnits(oMulledWindow, "Glass")
              oGlassList.Add(oGlass)
            Next
            For Each oGlass As Window In oGlassList
              TotalGlassWeight += CSSharedFunctions.CustomValue("CalculateGlassWeight", Nothing, oGlass)
            Next
          Next
          If TotalGlassWeight > 200 Then
            WarrantyAbove35 = True
            Exit For
          End If
        End If
      Next
      If WarrantyAbove35 Then
        Message = "Total glass weight for unit(s) mulled above double door is over 200 lbs maximum."
        AddWindowLimitation_Sizing_Overrideable(Message, common, strOverrideSize)
      End If

      'Triple glazed VistaLuxe AL MultiSlide panel weight
      WarrantyAbove35 = False
      ' A unit for which CC_IsVistaLuxeAL and CC_IsMultiSlide both hold and whose Glass Thickness
      ' is Triple Glazed raises the soft panel-weight note; no weight is computed here.
      For j As Integer = 0 To common.Windows.Count - 1
        If CSSharedFunctions.CC_IsVistaLuxeAL(common.Windows(j)) And CSSharedFunctions.CC_IsMultiSlide(common.Windows(j)) Then
          Dim sSlideThickness As String
          sSlideThickness = CSSharedFunctions.GetQuestionCurrentBackEndValue(common.Windows(j), "Glass", "Glass Thickness", True, "")
          If sSlideThickness = "Triple Glazed" Then
            WarrantyAbove35 = True
            Exit For
          End If
        End If
      Next
      If WarrantyAbove35 Then
        Message = "Maximum allowable panel weight is 550 lbs.  Calculation of actual weight and approval will be determined by Milenix."
        AddWindowLimitation_Soft(Message, common)
      End If

      'Other shape glass on stile & rail doors
      WarrantyAbove35 = False
      For j As Integer = 0 To common.Windows.Count - 1
        Dim sPanelStyle As String
        sPanelStyle = CSSharedFunctions.GetQuestionCurrentBackEndValue(common.Windows(j), "Unit", "Panel Style", True, "")
        ' ProductType is matched by case-insensitive substring on the enum name, so any type whose
        ' name contains StileAndRail qualifies; only Panel sub-units are then counted.
        If sPanelStyle = "Custom Panel Style w/ Glass" AndAlso common.Windows(j).ProductType.ToString().ToLower().Contains(ProductTypes.StileAndRail.ToString().ToLower()) Then
          For Each oPanel As AWindow In common.Windows(j).SubUnits.GetByType(SubUnitTypes.Panel)
            Dim GlassCount As Integer = 0
            Dim OtherShapeCount As Integer = 0
            For Each oGlass As Window In CommonConstants.FindSubUnits(oPanel, "Glass")
              GlassCount += 1
              If CSSharedFunctions.GetQuestionCurrentBackEndValue(oGlass, "Glass", "Glass Shape", True, "") = "Other" Then
                OtherShapeCount += 1
              End If
            Next
            ' AndAlso binds before OrElse, so a panel fails with two or more Other shapes, or with
            ' one Other among other glass. For example, a single glass that is Other passes, while
            ' two glass with one Other gives 1 > 0 and 1 <> 2 and fails.
            If OtherShapeCount > 1 OrElse OtherShapeCount > 0 AndAlso OtherShapeCount <> GlassCount Then
              WarrantyAbove35 = True
              Exit For
            End If
          Next
          If WarrantyAbove35 Then Exit For
        End If
      Next
      If WarrantyAbove35 Then
        AddWindowLimitation_Hard("More than 1 Other Shape Glass (Per Panel) is not currently supported on Stile & Rail Doors.  Please select a different Shape and/or Glass Quantity (Per Panel).", common)
      End If

      'Tempered glass required due to window placement
      WarrantyAbove35 = False
      For j As Integer = 0 To common.Windows.Count - 1
        ' Only units marked by CC_IsTemperedNeededDueToWindowPlacement are checked. Glass and
        ' Glass Thickness are read from the unit, and Tempered and Glass Type from each pane.
        If CSSharedFunctions.CC_IsTemperedNeededDueToWindowPlacement(common.Windows(j)) Then
          Dim sPlacementThickness As String
          Dim sPlacementGlass As String
          sPlacementThickness = CSSharedFunctions.GetQuestionCurrentBackEndValue(common.Windows(j), "Glass", "Glass Thickness", True, "")
          sPlacementGlass = CSSharedFunctions.GetQuestionCurrentBackEndValue(common.Windows(j), "Glass", "Glass", True, "")
          For Each oGlass As Window In CommonConstants.FindSubUnits(common.Windows(j), "Glass")
            Dim sPlacementTempered As String
            Dim sPlacementGlassType As String
            sPlacementTempered = CSSharedFunctions.GetQuestionCurrentBackEndValue(oGlass, "Glass", "Tempered", True, "")
            sPlacementGlassType = CSSharedFunctions.GetQuestionCurrentBackEndValue(oGlass, "Glass", "Glass Type", True, "")
            ' Comparison binds tighter than Not, and And tighter than Or. A pane with both answers
            ' present therefore fails unless Tempered is Yes, or its type contains Lami while the
            ' unit's Glass or Glass Thickness mentions Single. Panes with an empty Tempered or
            ' Glass Type answer are never flagged.
            If Not sPlacementTempered = "" And Not sPlacementGlassType = "" AndAlso _
               Not (sPlacementTempered = "Yes" Or sPlacementGlassType.Contains("Lami") And (sPlacementGlass.Contains("Single") Or sPlacementThickness.Contains("Single"))) Then
              WarrantyAbove35 = True
              Exit For
            End If
          Next
        End If
        If WarrantyAbove35 Then Exit For
      Next
      If WarrantyAbove35 Then
        AddWindowLimitation_Hard("Building Code requires that units next to a door have Tempered or Single Glazed Laminated Glass.", common)
      End If

      'Mixed glass types within a unit
      WarrantyAbove35 = False
      ' Every pair of distinct glass sub-units of a unit is compared by reference identity, and
      ' any two different Glass Type answers, laminated or not, raise the note. Both Exit For
      ' statements leave only the pane loops, so the unit loop still runs with the flag already
      ' set.
      For j As Integer = 0 To common.Windows.Count - 1
        For Each oFirstGlass As Window In CommonConstants.FindSubUnits(common.Windows(j), "Glass")
          Dim sFirstGlassType As String
          sFirstGlassType = CSSharedFunctions.GetQuestionCurrentBackEndValue(oFirstGlass, "Glass", "Glass Type", True, "")
          For Each oSecondGlass As Window In CommonConstants.FindSubUnits(common.Windows(j), "Glass")
            If oFirstGlass IsNot oSecondGlass Then
              Dim sSecondGlassType As String
              sSecondGlassType = CSSharedFunctions.GetQuestionCurrentBackEndValue(oSecondGlass, "Glass", "Glass Type", True, "")
              If sFirstGlassType <> sSecondGlassType Then
                WarrantyAbove35 = True
                Exit For
              End If
            End If
          Next
          If WarrantyAbove35 Then Exit For
        Next
      Next
      If WarrantyAbove35 Then
        AddWindowLimitation_ManufacturerNote("Mixed Lami Glass Type has been taken, please verify that the desired option is selected.", common)
      End If

    End If
    'End of Special Code

  End Sub
End Class
