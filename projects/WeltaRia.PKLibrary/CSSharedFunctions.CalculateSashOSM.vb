' Turns a window unit's configured answers into one sash OSM width or height for the lookup name
' passed in. The single shared function first climbs to the topmost window. It then reads that
' window's series, product name, model, vintage, operation, frame type, panel style, sash material
' and several product flags. Finally it branches on the lookup name, then on series, then on
' product and model. Many results are a base sub-unit or frame size plus or minus a fixed offset.
' Door and transom branches may instead measure a slab, shape or panel, or divide the frame width
' over the number of transom sash.
Imports WeltaRia

Partial Public Class CSSharedFunctions
    Inherits VSAPKLibrary

#Region "Formulas"

    ''' <summary>
    ''' Returns one outside sash measurement, chosen by strLookup, for the unit that contains oW.
    ''' All answers are read from the topmost window. Most lookups fall back to the unadjusted
    ''' sub-unit or window size when no rule matches. A strLookup that matches no Case returns 0.
    ''' </summary>
    Private Shared Function CalculateSashOSM(ByVal oW As AWindow, ByVal strLookup As String) As Single
        ' Walk to the root of the ParentWindow chain so that a nested sub unit reads the same unit
        ' answers and sub units as its outer unit. CC_IsForgent2_0 is still called with the oW
        ' passed in, not the root.
        Dim oTopWindow As Window = oW
        ' Each pass moves up one level. A window whose ParentWindow is already Nothing is used as
        ' it is, so a call on a top-level unit does no iterations and oTopWindow stays the same
        ' object as oW.
        Do Until oTopWindow.ParentWindow Is Nothing
            oTopWindow = oTopWindow.ParentWindow
        Loop
        ' This 0 is also the no-match marker. Each lookup that has a fallback tests sngReturnValue
        ' against exactly 0 after its tables run, so a branch must assign a non-zero value to
        ' count as matched.
        Dim sngReturnValue As Single = 0

        ' strR15 receives the Operation answer. Only the door and transom branches read it,
        ' through exact "Inswing" and "Outswing" comparisons; any other answer selects the
        ' non-Outswing tables or no rule at all.
        Dim strR15 As String
        ' strR18 receives the Model answer. The hung and slider tables compare it as a whole
        ' string, while the casement and studio tables test it with Contains, so the same answer
        ' can match differently in different lookups.
        Dim strR18 As String
        ' strR19 receives the Vintage answer. Only the Heritage, Classic and Ultra casement
        ' branches of the two Sash OSM lookups compare it, and a blank Vintage counts as one of
        ' the qualifying values there.
        Dim strR19 As String
        ' strR21 receives the Frame Type answer. It decides the early return for "Direct Set"
        ' before strLookup is looked at, and it is tested again inside the VistaLuxe door
        ' branches.
        Dim strR21 As String
        ' strR22 receives the Panel Style answer. "Wide Stiles" is the only value any branch tests
        ' for, and every other answer, blank included, takes the non-wide offset.
        Dim strR22 As String
        ' strR23 receives the Reverse Operation answer. Only the two flanker lookups use it, and
        ' only together with the "Single Slider" product name.
        Dim strR23 As String
        ' strR24 receives the Sash Material answer. Branches compare it with "Extruded",
        ' "Fiberglass", "Wood" and "Roll Formed", each as an exact string.
        Dim strR24 As String
        ' strProduct comes from CustomString rather than from a unit question. Every inner product
        ' Select Case below compares against it.
        Dim strProduct As String
        ' This is filled only inside the Heritage, Classic and Ultra hung branch of the top sash
        ' height lookup. Everywhere else it is left unassigned.
        Dim strTransomRadiusBlindStopCasing As String
        ' sashHinging is read only by the left, right and quad center sash width lookups. Each of
        ' them fetches the answer itself just before testing it.
        Dim sashHinging As String
        ' strDoorSill is assigned only in the fiberglass door branch of the Sash OSM Height
        ' lookup. That read comes from ParentWrapping instead of the unit.
        Dim strDoorSill As String
        Dim strSashInteriorFinish As String
        Dim strSeries As String = ""
        ' Only the Latitude, Windquest and Teutonic branches of the two Sash OSM lookups read this
        ' flag.
        Dim blnHasSidelites As Boolean = False
        ' blnOneWide splits the Latitude sliding width and the fiberglass door width into one-wide
        ' and multi-panel formulas.
        Dim blnOneWide As Boolean = False
        ' blnIsExteriorDoor is consulted only in the Latitude Case Else branches, after the
        ' sliding tests have failed.
        Dim blnIsExteriorDoor As Boolean = False
        ' blnIsFrenchCasement only adds the extra Vivante width. The Vivante height rule ignores
        ' it.
        Dim blnIsFrenchCasement As Boolean = False
        ' blnIsHeritage and blnIsUltra choose the Tilt-Turn offsets. blnIsUltra also gates the 3.5
        ' offset for casement picture and transom units.
        Dim blnIsHeritage As Boolean = False
        Dim blnIsUltra As Boolean = False

        ' sillOffset is Single like the measurements, so subtracting it from a Height needs no
        ' conversion.
        Dim sillOffset As Single

        ' Every series branch below compares strSeries, or in the transom stile tables
        ' oTopWindow.SeriesName itself, with full series names such as "Heritage Series".
        strSeries = oTopWindow.SeriesName.ToString
        ' These reads run for every call, whatever strLookup is, so a lookup that uses none of
        ' these answers still performs all of them.
        strR18 = GetQuestionCurrentBackEndValue(oTopWindow, "Unit", "Model", True, "")
        strR19 = GetQuestionCurrentBackEndValue(oTopWindow, "Unit", "Vintage", True, "")
        strR23 = GetQuestionCurrentBackEndValue(oTopWindow, "Unit", "Reverse Operation", True, "")
        strR15 = GetQuestionCurrentBackEndValue(oTopWindow, "Unit", "Operation", True, "")
        strR21 = GetQuestionCurrentBackEndValue(oTopWindow, "Unit", "Frame Type", True, "")
        ' Inside this class the qualified CSSharedFunctions. prefix calls the same shared method
        ' as the unqualified calls around it.
        strR22 = CSSharedFunctions.GetQuestionCurrentBackEndValue(oTopWindow, "Unit", "Panel Style", True, "")
        strR24 = GetQuestionCurrentBackEndValue(oTopWindow, "Unit", "Sash Material", True, "")
        ' The product flags below are all computed from oTopWindow once, before any branch.
        ' CC_IsForgent2_0, CC_IsHalfInSquareOut, CC_IsNewKDoorPanels, CC_IsCGImyQ and
        ' CC_RunTransomProfiles are instead called only inside the branches that need them.
        blnHasSidelites = CC_IsSlidingDoor(oTopWindow)
        blnOneWide = CC_IsOneWide(oTopWindow)
        blnIsExteriorDoor = CC_IsExteriorDoor(oTopWindow)
        blnIsFrenchCasement = CC_IsFrenchCasement(oTopWindow)
        blnIsHeritage = CC_IsHeritage(oTopWindow)
        blnIsUltra = CC_IsUltra(oTopWindow)
        ' The product name drives every inner Select Case, so a product name that no table lists
        ' falls back to the plain base size in each lookup that has a fallback.
        strProduct = CustomString("ReturnWindowProductName", Nothing, oTopWindow)
        ' Each lookup sets only the base it needs. A width lookup leaves sngHeight at 0.0, and a
        ' height lookup leaves sngWidth at 0.0, for the rest of the call.
        Dim sngWidth As Single = 0.0
        Dim sngHeight As Single = 0.0

        ' sillOffset is fetched for every lookup, but only the VistaLuxe Direct Set height paths
        ' subtract it.
        sillOffset = CustomValue("ReturnFloorSillOffset", oTopWindow.ParentCommon, oTopWindow)

        ' A Direct Set frame returns the top window width before strLookup is examined. This
        ' applies to every lookup, height lookups included.
        If strR21 = "Direct Set" Then Return oTopWindow.Width

        ' Lookup names are matched as exact strings. A name not listed here skips every branch and
        ' the function returns 0.
        Select Case strLookup
            ' Top and bottom sash widths share the Windquest Double Hung, Forgent and
            ' Heritage/Classic/Ultra offsets. They differ in Latitude, where the top sash takes
            ' 1.71875 or 1.734375 against the bottom's 2.25. Only the bottom table has Single Hung
            ' rows for Latitude and Windquest, so a Latitude Single Hung top sash returns its
            ' plain sub-unit width.
            Case = "Top Sash OSM Width"
                ' The top-sash lookups index SubUnits(0) with no count check, so the unit must
                ' have at least one sub unit. The bottom, center and flanker-reversed lookups
                ' index SubUnits(1) and need two.
                sngWidth = oTopWindow.SubUnits(0).Width

                ' A series not listed in this inner Select Case, such as Teutonic or Advantage,
                ' adds nothing and reaches the fallback below.
                Select Case strSeries
                    Case = "Latitude Series"
                        Select Case strProduct
                            Case = "Double Hung"
                                ' Example: a 30 top sash sub unit in a Latitude Double Hung gives
                                ' 30 + 1.71875 = 31.71875.
                                sngReturnValue = sngWidth + 1.71875
                            ' The doubled quote is VB's escape inside a string literal, so the
                            ' product name compared is Double Hung-Replacement : 3 1/4" Frame with
                            ' one inch mark.
                            Case = "Double Hung-Replacement : 3 1/4"" Frame"
                                ' Example: a 30 top sash sub unit in the Latitude replacement
                                ' frame gives 30 + 1.734375 = 31.734375.
                                sngReturnValue = sngWidth + 1.734375
                        End Select

                    Case = "Windquest Series"
                        Select Case strProduct
                            Case = "Double Hung"
                                ' Windquest lists only Double Hung for the top sash, so a
                                ' Windquest Single Hung top sash falls back. Example: 30 + 1.8125
                                ' = 31.8125.
                                sngReturnValue = sngWidth + 1.8125
                        End Select

                    Case = "Forgent Series"
                        Select Case strProduct
                            Case = "Double Hung"
                                ' The Forgent 2.0 test is made on the oW passed in, not on
                                ' oTopWindow.
                                If CC_IsForgent2_0(oW) = True Then
                                    ' Example: a 30 sub unit gives 32.5 for Forgent 2.0 and 32.531
                                    ' otherwise. Because 2.531 is not a binary fraction, the
                                    ' Single result carries a small rounding error that the 2.5
                                    ' result does not.
                                    sngReturnValue = sngWidth + 2.5
                                Else
                                    sngReturnValue = sngWidth + 2.531
                                End If
                        End Select

                    ' The three series share one table here. blnIsHeritage and blnIsUltra are not
                    ' consulted, so a Classic unit gets the same offsets as Heritage and Ultra.
                    Case = "Heritage Series", "Classic Series", "Ultra Series"
                        Select Case strProduct
                            Case = "Double Hung", "Single Hung", "Sash Kits"
                                ' The model is compared as a whole string, which is why "Sterling"
                                ' and "XL Sterling" are listed separately. A model outside these
                                ' five names, blank included, leaves 0 and falls back.
                                Select Case strR18
                                    Case = "Traditional"
                                        sngReturnValue = sngWidth + 2.53125
                                    Case = "Sterling", "XL Sterling"
                                        sngReturnValue = sngWidth + 2.21875
                                    Case = "Magnum"
                                        ' Magnum has the largest top sash width offset. Example:
                                        ' 30 + 4.125 = 34.125.
                                        sngReturnValue = sngWidth + 4.125
                                    Case = "Majesta"
                                        sngReturnValue = sngWidth + 3.25
                                    Case = "Old World Classic"
                                        sngReturnValue = sngWidth + 3.625
                                End Select
                            ' Pocket Window ignores the model and takes the same offset as
                            ' Sterling.
                            Case = "Pocket Window"
                                sngReturnValue = sngWidth + 2.21875
                        End Select
                End Select
                ' A result of exactly 0 means no series/product/model rule matched. The plain
                ' sub-unit width is returned instead of 0. Any new rule that could compute 0 would
                ' also land here.
                If sngReturnValue = 0 Then Return sngWidth

            ' Compared with the width table, the Latitude replacement frame uses the same 1.71875
            ' as Double Hung here, and Forgent has no Forgent 2.0 split for height.
            Case = "Top Sash OSM Height"
                sngHeight = oTopWindow.SubUnits(0).Height

                Select Case strSeries
                    Case = "Latitude Series"
                        Select Case strProduct
                            Case = "Double Hung"
                                ' Example: a 36 top sash sub unit gives 36 + 1.71875 = 37.71875.
                                sngReturnValue = sngHeight + 1.71875
                            Case = "Double Hung-Replacement : 3 1/4"" Frame"
                                sngReturnValue = sngHeight + 1.71875
                        End Select

                    Case = "Windquest Series"
                        Select Case strProduct
                            Case = "Double Hung"
                                ' The Windquest height offset of 1.9375 is larger than its width
                                ' offset of 1.8125. Example: 36 + 1.9375 = 37.9375.
                                sngReturnValue = sngHeight + 1.9375
                        End Select

                    Case = "Forgent Series"
                        Select Case strProduct
                            Case = "Double Hung"
                                ' Example: a 36 Forgent top sash gives 38.5, whichever Forgent
                                ' version the unit is.
                                sngReturnValue = sngHeight + 2.5
                        End Select

                    Case = "Heritage Series", "Classic Series", "Ultra Series"
                        Select Case strProduct
                            Case = "Double Hung", "Single Hung", "Sash Kits"
                                ' The radius blind stop adjustment applies only when the unit is
                                ' half-in-square-out and the "Radius Blind Stop/Casing" answer is
                                ' exactly "Yes". Traditional models and Pocket Window never take
                                ' it.
                                Dim blnRadiusBlindStopCasing As Boolean
                                strTransomRadiusBlindStopCasing = GetQuestionCurrentBackEndValue(oTopWindow, "Unit", "Radius Blind Stop/Casing", True, "")
                                blnRadiusBlindStopCasing = False
                                ' AndAlso skips the string test when CC_IsHalfInSquareOut returns
                                ' False. The answer has already been fetched on the line above
                                ' either way.
                                If CC_IsHalfInSquareOut(oTopWindow) AndAlso strTransomRadiusBlindStopCasing = "Yes" Then
                                    blnRadiusBlindStopCasing = True
                                End If
                                Select Case strR18
                                    Case = "Traditional"
                                        ' Traditional takes no radius blind stop adjustment.
                                        ' Example: 40 + 2.96875 = 42.96875.
                                        sngReturnValue = sngHeight + 2.96875
                                    Case = "Sterling", "XL Sterling"
                                        ' Example: a 40 Sterling sub unit gives 43.0625, or 43.25
                                        ' with the radius blind stop adjustment.
                                        sngReturnValue = sngHeight + 3.0625
                                        If blnRadiusBlindStopCasing = True Then
                                            sngReturnValue = sngReturnValue + 0.1875
                                        End If
                                    ' Example: a Magnum with the radius blind stop on a 40 sub
                                    ' unit gives 40 + 4.375 + 1 = 45.375. Without it the result is
                                    ' 44.375.
                                    Case = "Magnum"
                                        sngReturnValue = sngHeight + 4.375
                                        If blnRadiusBlindStopCasing = True Then
                                            sngReturnValue = sngReturnValue + 1
                                        End If
                                    ' Majesta and Old World Classic shrink with the radius blind
                                    ' stop. Example: a 40 Majesta gives 40 + 4.125 - 0.09375 =
                                    ' 44.03125.
                                    Case = "Majesta"
                                        sngReturnValue = sngHeight + 4.125
                                        If blnRadiusBlindStopCasing = True Then
                                            sngReturnValue = sngReturnValue + -0.09375
                                        End If
                                    Case = "Old World Classic"
                                        ' Example: a 40 Old World Classic gives 43.3125, or 40 +
                                        ' 3.3125 - 0.3125 = 43 with the radius blind stop.
                                        sngReturnValue = sngHeight + 3.3125
                                        If blnRadiusBlindStopCasing = True Then
                                            sngReturnValue = sngReturnValue + -0.3125
                                        End If
                                End Select
                            Case = "Pocket Window"
                                ' Example: a 40 Pocket Window top sash gives 43, with no radius
                                ' blind stop adjustment whatever the answers.
                                sngReturnValue = sngHeight + 3
                        End Select
                End Select
                If sngReturnValue = 0 Then Return sngHeight

            ' The Heritage, Classic and Ultra offsets and the Forgent rule here are identical to
            ' the top sash width table. Only the base comes from SubUnits(1) instead of
            ' SubUnits(0).
            Case = "Bottom Sash OSM Width"
                sngWidth = oTopWindow.SubUnits(1).Width

                Select Case strSeries
                    Case = "Latitude Series"
                        Select Case strProduct
                            Case = "Double Hung"
                                ' Example: a 30 Latitude bottom sash gives 30 + 2.25 = 32.25,
                                ' against 31.71875 for a top sash of the same size.
                                sngReturnValue = sngWidth + 2.25
                            Case = "Double Hung-Replacement : 3 1/4"" Frame"
                                sngReturnValue = sngWidth + 2.25
                            Case = "Single Hung"
                                ' Single Hung appears only in the bottom sash tables for Latitude
                                ' and Windquest. Example: 30 + 1.5 = 31.5.
                                sngReturnValue = sngWidth + 1.5
                        End Select

                    Case = "Windquest Series"
                        Select Case strProduct
                            Case = "Double Hung"
                                sngReturnValue = sngWidth + 1.8125
                            Case = "Single Hung"
                                ' Windquest Single Hung takes 1.828125, slightly more than its
                                ' Double Hung 1.8125.
                                sngReturnValue = sngWidth + 1.828125
                        End Select

                    Case = "Forgent Series"
                        Select Case strProduct
                            Case = "Double Hung"
                                ' As in the top sash width, the Forgent 2.0 test is made on oW,
                                ' and the 2.0 unit takes the smaller offset.
                                If CC_IsForgent2_0(oW) = True Then
                                    sngReturnValue = sngWidth + 2.5
                                Else
                                    sngReturnValue = sngWidth + 2.531
                                End If
                        End Select

                    Case = "Heritage Series", "Classic Series", "Ultra Series"
                        Select Case strProduct
                            Case = "Double Hung", "Single Hung", "Sash Kits"
                                Select Case strR18
                                    Case = "Traditional"
                                        sngReturnValue = sngWidth + 2.53125
                                    Case = "Sterling", "XL Sterling"
                                        sngReturnValue = sngWidth + 2.21875
                                    Case = "Magnum"
                                        sngReturnValue = sngWidth + 4.125
                                    Case = "Majesta"
                                        sngReturnValue = sngWidth + 3.25
                                    Case = "Old World Classic"
                                        sngReturnValue = sngWidth + 3.625
                                End Select
                            Case = "Pocket Window"
                                sngReturnValue = sngWidth + 2.21875
                        End Select
                End Select
                If sngReturnValue = 0 Then Return sngWidth

            ' The bottom sash heights have no radius blind stop adjustment, and for each Heritage
            ' model they are larger than the top sash height offsets.
            Case = "Bottom Sash OSM Height"
                sngHeight = oTopWindow.SubUnits(1).Height

                Select Case strSeries
                    Case = "Latitude Series"
                        Select Case strProduct
                            Case = "Double Hung"
                                ' Example: a 40 Latitude bottom sash gives 40 + 2.25 = 42.25.
                                sngReturnValue = sngHeight + 2.25
                            Case = "Double Hung-Replacement : 3 1/4"" Frame"
                                sngReturnValue = sngHeight + 2.25
                            Case = "Single Hung"
                                sngReturnValue = sngHeight + 1.5
                        End Select

                    Case = "Windquest Series"
                        Select Case strProduct
                            Case = "Double Hung"
                                sngReturnValue = sngHeight + 1.9375
                            Case = "Single Hung"
                                ' Windquest Single Hung height takes 1.8125, less than its Double
                                ' Hung 1.9375.
                                sngReturnValue = sngHeight + 1.8125
                        End Select

                    Case = "Forgent Series"
                        Select Case strProduct
                            Case = "Double Hung"
                                sngReturnValue = sngHeight + 2.5
                        End Select

                    Case = "Heritage Series", "Classic Series", "Ultra Series"
                        Select Case strProduct
                            Case = "Double Hung", "Single Hung", "Sash Kits"
                                Select Case strR18
                                    Case = "Traditional"
                                        ' Example: a 40 Traditional bottom sash gives 40 + 3.9375
                                        ' = 43.9375, against 42.96875 for the top sash.
                                        sngReturnValue = sngHeight + 3.9375
                                    Case = "Sterling", "XL Sterling"
                                        sngReturnValue = sngHeight + 4.15625
                                    Case = "Magnum"
                                        sngReturnValue = sngHeight + 4.375
                                    Case = "Majesta"
                                        ' Majesta has the largest bottom height offset. Magnum and
                                        ' Old World Classic share 4.375.
                                        sngReturnValue = sngHeight + 5.25
                                    Case = "Old World Classic"
                                        sngReturnValue = sngHeight + 4.375
                                End Select
                            Case = "Pocket Window"
                                ' Pocket Window takes the same bottom height offset as Sterling.
                                sngReturnValue = sngHeight + 4.15625
                        End Select
                End Select
                If sngReturnValue = 0 Then Return sngHeight

            ' Latitude and Windquest match product names ending in "Slider" or "Sliders", while
            ' the Heritage group matches names ending in "Sliding Window". Each series therefore
            ' reacts only to its own naming, and any other name falls back.
            Case = "Flanker Sash OSM Width"
                ' Only a Single Slider with Reverse Operation "Yes" measures the flanker from the
                ' second sub unit. Every other product measures it from the first, so SubUnits(1)
                ' must exist in that one case.
                If strProduct = "Single Slider" And strR23 = "Yes" Then
                    sngWidth = oTopWindow.SubUnits(1).Width
                Else
                    sngWidth = oTopWindow.SubUnits(0).Width
                End If

                Select Case strSeries
                    Case = "Latitude Series"
                        Select Case strProduct
                            Case = "Single Slider"
                                ' Example: a 30 Latitude single slider flanker gives 31.5, and a
                                ' 30 double slider gives 31.71875.
                                sngReturnValue = sngWidth + 1.5
                            Case = "Double Slider"
                                sngReturnValue = sngWidth + 1.71875
                            Case = "Double Slider-Replacement : 3 1/4"" Frame"
                                sngReturnValue = sngWidth + 1.71875
                            Case = "Triple Sliders"
                                sngReturnValue = sngWidth + 1.71875
                            Case = "Triple Sliders-Replacement : 3 1/4"" Frame"
                                sngReturnValue = sngWidth + 1.71875
                            Case = "Picture Sliders"
                                sngReturnValue = sngWidth + 1.5
                        End Select

                    Case = "Windquest Series"
                        Select Case strProduct
                            Case = "Single Slider"
                                ' Windquest has only the Single Slider rule. Any other Windquest
                                ' slider returns its plain sub-unit width.
                                sngReturnValue = sngWidth + 1.828125
                        End Select

                    Case = "Forgent Series"
                        ' Forgent matches any product name containing "Triple Sliding Window", not
                        ' only the exact name.
                        If strProduct.Contains("Triple Sliding Window") = True Then
                            If CC_IsForgent2_0(oW) = True Then
                                sngReturnValue = sngWidth + 2.517
                            Else
                                sngReturnValue = sngWidth + 2.517
                            End If
                        End If

                    Case = "Heritage Series", "Classic Series", "Ultra Series"
                        Select Case strProduct
                            ' The single sliding window ignores the model. Example: 30 + 2.9375 =
                            ' 32.9375.
                            Case = "Single Sliding Window"
                                sngReturnValue = sngWidth + 2.9375
                            Case = "Double Sliding Window"
                                ' "Traditional" is the only model with its own offset here. Every
                                ' other model, blank included, takes the Case Else value.
                                Select Case strR18
                                    Case = "Traditional"
                                        ' Example: a 30 Traditional double sliding flanker gives
                                        ' 32.96875, and a 30 Sterling gives 33.015625.
                                        sngReturnValue = sngWidth + 2.96875
                                    Case Else
                                        sngReturnValue = sngWidth + 3.015625
                                End Select
                            Case = "Triple Sliding Window"
                                Select Case strR18
                                    Case = "Traditional"
                                        sngReturnValue = sngWidth + 2.96875
                                    Case Else
                                        ' For triple sliders, models other than Traditional take a
                                        ' smaller offset than Traditional, the reverse of the
                                        ' double slider table.
                                        sngReturnValue = sngWidth + 2.625
                                End Select
                            Case = "Quad Sliding Window"
                                ' The quad sliding window ignores the model and takes 2.625.
                                sngReturnValue = sngWidth + 2.625
                        End Select
                End Select
                If sngReturnValue = 0 Then Return sngWidth

            ' The flanker height uses the same SubUnits(0)/SubUnits(1) choice as the flanker
            ' width, and the same Reverse Operation test.
            Case = "Flanker Sash OSM Height"
                If strProduct = "Single Slider" And strR23 = "Yes" Then
                    sngHeight = oTopWindow.SubUnits(1).Height
                Else
                    sngHeight = oTopWindow.SubUnits(0).Height
                End If

                Select Case strSeries
                    Case = "Latitude Series"
                        Select Case strProduct
                            Case = "Single Slider"
                                ' Example: a 40 Latitude single slider flanker gives 41.5.
                                sngReturnValue = sngHeight + 1.5
                            Case = "Double Slider"
                                sngReturnValue = sngHeight + 1.71875
                            Case = "Double Slider-Replacement : 3 1/4"" Frame"
                                sngReturnValue = sngHeight + 1.71875
                            Case = "Triple Sliders"
                                sngReturnValue = sngHeight + 1.71875
                            Case = "Triple Sliders-Replacement : 3 1/4"" Frame"
                                sngReturnValue = sngHeight + 1.71875
                            Case = "Picture Sliders"
                                sngReturnValue = sngHeight + 1.5
                        End Select

                    Case = "Windquest Series"
                        Select Case strProduct
                            Case = "Single Slider"
                                sngReturnValue = sngHeight + 1.828125
                        End Select

                    Case = "Forgent Series"
                        If strProduct.Contains("Triple Sliding Window") = True Then
                            If CC_IsForgent2_0(oW) = True Then
                                ' Unlike the flanker width, the height splits on Forgent 2.0.
                                ' Example: a 40 sub unit gives 42.531 for 2.0 and 42.517
                                ' otherwise.
                                sngReturnValue = sngHeight + 2.531
                            Else
                                sngReturnValue = sngHeight + 2.517
                            End If
                        End If

                    Case = "Heritage Series", "Classic Series", "Ultra Series"
                        Select Case strProduct
                            Case = "Single Sliding Window"
                                ' The Heritage group flanker height takes 2.625 for every sliding
                                ' product except the Traditional double and triple.
                                sngReturnValue = sngHeight + 2.625
                            Case = "Double Sliding Window"
                                Select Case strR18
                                    Case = "Traditional"
                                        ' Traditional double and triple flankers share 2.53125.
                                        ' Example: 40 + 2.53125 = 42.53125.
                                        sngReturnValue = sngHeight + 2.53125
                                    Case Else
                                        sngReturnValue = sngHeight + 2.625
                                End Select
                            Case = "Triple Sliding Window"
                                Select Case strR18
                                    Case = "Traditional"
                                        sngReturnValue = sngHeight + 2.53125
                                    Case Else
                                        sngReturnValue = sngHeight + 2.625
                                End Select
                            Case = "Quad Sliding Window"
                                sngReturnValue = sngHeight + 2.625
                        End Select
                End Select
                If sngReturnValue = 0 Then Return sngHeight

            ' Left and right sash widths do not depend on series and always produce a non-zero
            ' value, so they have no fallback. Example: a 24 sub unit with AL hinging gives
            ' 26.625. With any other hinging code it gives 27.
            Case = "Left Sash OSM Width"
                sngWidth = oTopWindow.SubUnits(0).Width
                ' Hinging is read from the top window. Any code other than the three listed, blank
                ' included, takes the 3 offset.
                sashHinging = GetQuestionCurrentBackEndValue(oTopWindow, "Unit", "Hinging", True, "")
                ' A Triple Sliding Window product takes 2.625 whatever the hinging answer, because
                ' the product test is joined by Or.
                If sashHinging = "AF" Or sashHinging = "AL" Or sashHinging = "ASSA" _
                Or strProduct = "Triple Sliding Window" Then
                    sngReturnValue = sngWidth + 2.625
                Else
                    sngReturnValue = sngWidth + 3
                End If


            ' This mirrors the left sash rule with the FA and AR codes in place of AF and AL. ASSA
            ' and Triple Sliding Window take 2.625 on both sides.
            Case = "Right Sash OSM Width"
                ' The right sash uses SubUnits(0) as well, so the left and right lookups share one
                ' base and differ only in which hinging codes take the smaller offset.
                sngWidth = oTopWindow.SubUnits(0).Width
                sashHinging = GetQuestionCurrentBackEndValue(oTopWindow, "Unit", "Hinging", True, "")
                ' Example: a 24 sub unit with FA hinging gives 26.625 on the right. With AF
                ' hinging the same unit gives 27 on the right and 26.625 on the left.
                If sashHinging = "FA" Or sashHinging = "AR" Or sashHinging = "ASSA" _
                Or strProduct = "Triple Sliding Window" Then
                    sngReturnValue = sngWidth + 2.625
                Else
                    sngReturnValue = sngWidth + 3
                End If


            ' Latitude and Windquest share one center table that lists only the two Triple Sliders
            ' names. Any other product in those series falls back.
            Case = "Center Sash OSM Width"
                sngWidth = oTopWindow.SubUnits(1).Width
                Select Case strSeries
                    Case = "Latitude Series", "Windquest Series"
                        Select Case strProduct
                            Case = "Triple Sliders"
                                ' Example: a 20 Latitude or Windquest center sash gives 20 +
                                ' 1.71875 = 21.71875.
                                sngReturnValue = sngWidth + 1.71875
                            Case = "Triple Sliders-Replacement : 3 1/4"" Frame"
                                sngReturnValue = sngWidth + 1.71875
                        End Select

                    Case = "Forgent Series"
                        If strProduct.Contains("Triple Sliding Window") = True Then
                            If CC_IsForgent2_0(oW) = True Then
                                sngReturnValue = sngWidth + 2.517
                            Else
                                sngReturnValue = sngWidth + 2.517
                            End If
                        End If

                    Case = "Heritage Series", "Classic Series", "Ultra Series"
                        Select Case strProduct
                            Case = "Triple Sliding Window"
                                Select Case strR18
                                    Case = "Traditional"
                                        ' Example: a 20 Traditional triple center sash gives
                                        ' 22.96875, and any other model gives 23.375.
                                        sngReturnValue = sngWidth + 2.96875
                                    Case Else
                                        sngReturnValue = sngWidth + 3.375
                                End Select
                            Case = "Quad Sliding Window"
                                ' Only the quad center sash reads Hinging. ASSA gives 2.796875,
                                ' any other answer gives 3.171875.
                                sashHinging = GetQuestionCurrentBackEndValue(oTopWindow, "Unit", "Hinging", True, "")
                                If sashHinging = "ASSA" Then
                                    ' Example: a 20 quad center sash with ASSA hinging gives
                                    ' 22.796875, and 23.171875 otherwise.
                                    sngReturnValue = sngWidth + 2.796875
                                Else
                                    sngReturnValue = sngWidth + 3.171875
                                End If
                        End Select
                End Select
                If sngReturnValue = 0 Then Return sngWidth

            ' The center height base also comes from SubUnits(1), so a unit with a single sub unit
            ' cannot use this lookup.
            Case = "Center Sash OSM Height"
                sngHeight = oTopWindow.SubUnits(1).Height
                Select Case strSeries
                    Case = "Latitude Series", "Windquest Series"
                        Select Case strProduct
                            Case = "Triple Sliders"
                                sngReturnValue = sngHeight + 1.71875
                            Case = "Triple Sliders-Replacement : 3 1/4"" Frame"
                                sngReturnValue = sngHeight + 1.71875
                        End Select

                    Case = "Forgent Series"
                        If strProduct.Contains("Triple Sliding Window") = True Then
                            If CC_IsForgent2_0(oW) = True Then
                                ' The center height repeats the Forgent split of the flanker
                                ' height: 2.531 for Forgent 2.0 and 2.517 otherwise.
                                sngReturnValue = sngHeight + 2.531
                            Else
                                sngReturnValue = sngHeight + 2.517
                            End If
                        End If

                    Case = "Heritage Series", "Classic Series", "Ultra Series"
                        Select Case strProduct
                            ' Triple and quad center heights share one table: "Traditional" or any
                            ' other model.
                            Case = "Triple Sliding Window", "Quad Sliding Window"
                                Select Case strR18
                                    Case = "Traditional"
                                        sngReturnValue = sngHeight + 2.53125
                                    Case Else
                                        ' Example: a 40 non-Traditional center sash gives 40 +
                                        ' 3.40625 = 43.40625.
                                        sngReturnValue = sngHeight + 3.40625
                                End Select
                        End Select
                End Select
                If sngReturnValue = 0 Then Return sngHeight

            ' This is the widest table. Door and transom products may replace the base-plus-offset
            ' pattern with a measured slab, shape or panel width, or with a division of the full
            ' frame width.
            Case = "Sash OSM Width"
                ' A unit with no sub units uses its own width as the base instead of indexing
                ' SubUnits(0).
                If oTopWindow.SubUnits.Count <> 0 Then
                    sngWidth = oTopWindow.SubUnits(0).Width
                Else
                    sngWidth = oTopWindow.Width
                End If

                Select Case strSeries
                    Case = "Latitude Series"
                        Select Case strProduct
                            Case = "Casement", "Awnings"
                                ' Example: a 24 Latitude casement or awning sub unit gives 24 +
                                ' 3.6875 = 27.6875.
                                sngReturnValue = sngWidth + 3.6875
                            Case = "Basement"
                                ' Example: a 24 Latitude basement sash gives 25.5.
                                sngReturnValue = sngWidth + 1.5
                            Case Else
                                ' blnHasSidelites is set from CC_IsSlidingDoor. The one-wide case
                                ' must be tested before the plain sliding case. An exterior door
                                ' is measured with 6.6875 only when it is not sliding. Any other
                                ' product matches nothing and falls back.
                                If blnHasSidelites And blnOneWide Then
                                    ' Example: a 30 sub unit gives 33.75 for a one-wide sliding
                                    ' unit, 33.84375 for another sliding unit, and 36.6875 for a
                                    ' non-sliding exterior door.
                                    sngReturnValue = sngWidth + 3.75
                                ElseIf blnHasSidelites Then
                                    sngReturnValue = sngWidth + 3.84375
                                ElseIf blnIsExteriorDoor Then
                                    sngReturnValue = sngWidth + 6.6875
                                End If
                        End Select

                    Case = "Windquest Series"
                        Select Case strProduct
                            Case = "Casement", "Awnings"
                                ' Windquest casements and awnings take 3.734375. Example: 24 +
                                ' 3.734375 = 27.734375.
                                sngReturnValue = sngWidth + 3.734375
                            Case Else
                                If blnHasSidelites Then
                                    ' Example: a Windquest sliding unit with a 30 sub unit gives
                                    ' 30 + 9.59375 = 39.59375. Windquest has no exterior door or
                                    ' one-wide rule.
                                    sngReturnValue = sngWidth + 9.59375
                                End If
                        End Select

                    Case = "Forgent Series"
                        Select Case strProduct
                            ' All three Forgent casement products share 3.172, which is not a
                            ' binary fraction, so the Single result is rounded.
                            Case = "Casement", "Awnings", "Casement/Awning Picture Sash Set"
                                sngReturnValue = sngWidth + 3.172
                            Case = "Double Hung Studio Sash Set"
                                sngReturnValue = sngWidth + 2.531
                            Case = "Sliding Window"
                                ' Here the Forgent 2.0 unit takes the larger 2.531 offset, the
                                ' reverse of the Forgent Double Hung top and bottom widths, where
                                ' 2.0 takes 2.5.
                                If CC_IsForgent2_0(oW) = True Then
                                    sngReturnValue = sngWidth + 2.531
                                Else
                                    sngReturnValue = sngWidth + 2.5
                                End If
                        End Select
                    ' Teutonic has only the sliding rule. A Teutonic unit that CC_IsSlidingDoor
                    ' rejects returns its plain base width.
                    Case = "Teutonic Series"
                        If blnHasSidelites Then
                            ' Example: a 30 Teutonic sliding unit gives 30 + 5.659 = 35.659.
                            sngReturnValue = sngWidth + 5.659
                        End If
                    ' In the Heritage, Classic and Ultra branch the product name alone picks the
                    ' rule. The series splits only through blnIsHeritage and blnIsUltra, and only
                    ' where those flags are tested.
                    Case = "Heritage Series", "Classic Series", "Ultra Series"
                        Select Case strProduct
                            Case = "Casement", "Awnings"
                                ' A Model containing "Push Out" always takes 4.25. Otherwise only
                                ' Extruded sash material with a blank Vintage or one of the four
                                ' #706 vintages takes 3.5. Any other vintage or material takes
                                ' 2.8125.
                                If strR18.Contains("Push Out") = False Then
                                    ' Example: a non-Extruded material on a 24 sub unit gives
                                    ' 26.8125, whatever the vintage.
                                    If strR24 = "Extruded" Then
                                        If strR24 = "Extruded" Then
                                            ' Example: Extruded with vintage "#706S" on a 24 sub
                                            ' unit gives 27.5. Any vintage outside these five
                                            ' exact strings gives 26.8125.
                                            If strR19 = "" Or strR19 = "#706" Or strR19 = "#706S" Or strR19 = "#706S / Pre-#214 Euro Hinge Locations" Or strR19 = "#706 / Pre-#214 Euro Hinge Locations" Then
                                                sngReturnValue = sngWidth + 3.5
                                            Else
                                                sngReturnValue = sngWidth + 2.8125
                                            End If
                                        End If
                                    Else
                                        sngReturnValue = sngWidth + 2.8125
                                    End If
                                ElseIf strR18.Contains("Push Out") = True Then
                                    sngReturnValue = sngWidth + 4.25
                                End If
                            ' French Casement width follows the same Push Out, material and
                            ' vintage rule as Casement and Awnings.
                            Case = "French Casement"
                                If strR18.Contains("Push Out") = False Then
                                    If strR24 = "Extruded" Then
                                        If strR24 = "Extruded" Then
                                            If strR19 = "" Or strR19 = "#706" Or strR19 = "#706S" Or strR19 = "#706S / Pre-#214 Euro Hinge Locations" Or strR19 = "#706 / Pre-#214 Euro Hinge Locations" Then
                                                sngReturnValue = sngWidth + 3.5
                                            Else
                                                sngReturnValue = sngWidth + 2.8125
                                            End If
                                        End If
                                    Else
                                        sngReturnValue = sngWidth + 2.8125
                                    End If
                                ElseIf strR18.Contains("Push Out") = True Then
                                    sngReturnValue = sngWidth + 4.25
                                End If
                            Case = "Casement/Awning Picture", "Casement/Awning Transom"
                                If strR18.Contains("Push Out") = False Then
                                    If strR24 = "Extruded" Then
                                        If strR24 = "Extruded" Then
                                            ' For picture and transom units the 3.5 offset is
                                            ' limited to Ultra, and only blank, "#706" and "#706S"
                                            ' vintages qualify. The Pre-#214 vintages take 2.8125
                                            ' here.
                                            If blnIsUltra Then
                                                ' Example: an Ultra Extruded unit with a blank
                                                ' vintage on a 24 sub unit gives 27.5. A Heritage or
                                                ' Classic unit with the same answers gives 26.8125.
                                                If strR19 = "" Or strR19 = "#706" Or strR19 = "#706S" Then
                                                    sngReturnValue = sngWidth + 3.5
                                                Else
                                                    sngReturnValue = sngWidth + 2.8125
                                                End If
                                            Else
                                                sngReturnValue = sngWidth + 2.8125
                                            End If
                                        End If
                                    Else
                                        sngReturnValue = sngWidth + 2.8125
                                    End If
                                ElseIf strR18.Contains("Push Out") = True Then
                                    sngReturnValue = sngWidth + 4.25
                                End If
                            Case = "Inswing Casement", "Inswing French Casement"
                                ' Inswing casements ignore model, vintage and material. Example:
                                ' 24 + 2.9375 = 26.9375.
                                sngReturnValue = sngWidth + 2.9375
                            Case = "Double/Single Hung Studio"
                                ' Select Case True takes the first Model that matches by
                                ' substring, so "XL Sterling" lands on the Sterling case. A model
                                ' containing none of these four names, Old World Classic included,
                                ' leaves 0 and falls back.
                                Select Case True
                                    ' In Select Case True, each "Case = expression" compares True
                                    ' with the Boolean on the right, so the first Contains test
                                    ' that returns True picks the branch.
                                    Case = strR18.Contains("Traditional")
                                        ' Traditional and Sterling share one studio width.
                                        ' Example: 24 + 3.4375 = 27.4375.
                                        sngReturnValue = sngWidth + 3.4375
                                    Case = strR18.Contains("Sterling")
                                        sngReturnValue = sngWidth + 3.4375
                                    Case = strR18.Contains("Magnum")
                                        ' Magnum and Majesta studio widths match their top sash
                                        ' width offsets, 4.125 and 3.25.
                                        sngReturnValue = sngWidth + 4.125
                                    Case = strR18.Contains("Majesta")
                                        sngReturnValue = sngWidth + 3.25
                                End Select
                            Case = "Double/Single Hung Transom"
                                Select Case True
                                    Case = strR18.Contains("Traditional")
                                        ' Example: a 24 Traditional or Sterling transom sub unit
                                        ' gives 27.875. The Magnum and Majesta offsets are the
                                        ' same as for the studio.
                                        sngReturnValue = sngWidth + 3.875
                                    Case = strR18.Contains("Sterling")
                                        sngReturnValue = sngWidth + 3.875
                                    Case = strR18.Contains("Magnum")
                                        sngReturnValue = sngWidth + 4.125
                                    Case = strR18.Contains("Majesta")
                                        sngReturnValue = sngWidth + 3.25
                                End Select
                            Case = "Folding Door", "Folding Window", "Exterior Swinging Door", "Commercial Swinging Door", "Pivot Door"
                                ' Non-fiberglass doors measure the slab itself rather than
                                ' applying an offset. If the top window is not a slab, the loop
                                ' keeps the last Shape sub unit whose name contains "Slab".
                                ' Finding none leaves 0 and falls back.
                                If strR24 <> "Fiberglass" Then
                                    If Not oTopWindow.SubUnitName.Contains("Slab") Then
                                        For Each compo As AWindow In oTopWindow.SubUnits.GetByType(SubUnitTypes.Shape)
                                            If compo.SubUnitName.Contains("Slab") Then sngReturnValue = compo.Width
                                        Next
                                    Else
                                        ' When the top window is itself a slab, its own full width
                                        ' is returned with no offset, and the SubUnits(0) base is
                                        ' not used.
                                        sngReturnValue = oTopWindow.Width
                                    End If
                                ElseIf strR24 = "Fiberglass" Then
                                    ' Fiberglass one-wide units deduct from the full frame width.
                                    ' Other units split the rest over two panels. Example: an
                                    ' Inswing 72 wide pair gives (72 - 2.625) / 2 = 34.6875. An
                                    ' Operation other than Inswing or Outswing leaves 0 and falls
                                    ' back.
                                    If strR15 = "Inswing" And blnOneWide Then
                                        ' Example: a 36 one-wide Inswing fiberglass unit gives 36
                                        ' - 1.75 = 34.25.
                                        sngReturnValue = oTopWindow.Width - 1.75
                                    ElseIf strR15 = "Inswing" And blnOneWide = False Then
                                        sngReturnValue = (oTopWindow.Width - 2.625) / 2
                                    ElseIf strR15 = "Outswing" And blnOneWide Then
                                        ' Example: a 36 one-wide Outswing fiberglass unit gives 36
                                        ' - 2.375 = 33.625.
                                        sngReturnValue = oTopWindow.Width - 2.375
                                    ElseIf strR15 = "Outswing" And blnOneWide = False Then
                                        ' Example: a 72 wide Outswing fiberglass pair gives (72 -
                                        ' 3.375) / 2 = 34.3125.
                                        sngReturnValue = (oTopWindow.Width - 3.375) / 2
                                    End If
                                End If
                            ' The transom width starts from the full top window width, not from
                            ' the SubUnits(0) base.
                            Case = "Swinging Door Transom"
                                Dim strProfile As String = ""
                                ' Profile is read only when the Unit group and its Profile
                                ' question both exist and the question is visible. Otherwise
                                ' strProfile stays blank and matches no rule below.
                                If oTopWindow.QuestionGroups("Unit") IsNot Nothing Then
                                    If oTopWindow.QuestionGroups("Unit").Questions("Profile") IsNot Nothing Then
                                        If oTopWindow.QuestionGroups("Unit").Questions("Profile").Visible Then
                                            ' Profile is read through CurrentStringValue directly,
                                            ' not through GetQuestionCurrentBackEndValue like the
                                            ' other answers, so the codes below are compared with
                                            ' that property's text.
                                            strProfile = oTopWindow.QuestionGroups("Unit").Questions("Profile").CurrentStringValue.ToString
                                        End If
                                    End If
                                End If
                                ' VB's And binds tighter than Or, so "URDHSS" matches here only
                                ' with Extruded sash material, while UDH134, UDH134B, DH134 and
                                ' DH134B match whatever the material. URDHSS with any other
                                ' material falls through to the Wood test below. If it matches
                                ' neither, no profile rule applies.
                                If strProfile = "URDHSS" And strR24 = "Extruded" Or strProfile = "UDH134" _
                                Or strProfile = "UDH134B" Or strProfile = "DH134" Or strProfile = "DH134B" Then
                                    ' Example: a 36 transom with profile UDH134 gives 36 - 1.625 =
                                    ' 34.375.
                                    sngReturnValue = oTopWindow.Width - 1.625
                                ElseIf strProfile = "URDHSS" And strR24 = "Wood" Then
                                    ' Example: a 36 Wood transom with URDHSS gives 34.5. URDHSS
                                    ' with any material other than Extruded or Wood matches no
                                    ' rule in this chain.
                                    sngReturnValue = oTopWindow.Width - 1.5
                                ElseIf (strProfile = "UMDSS" Or strProfile = "USPSS") _
                                And (strR24 = "Roll Formed" Or strR24 = "Wood") _
                                Or strProfile = "MDSS" Or strProfile = "SPSS" Then
                                    ' The parentheses make UMDSS and USPSS need Roll Formed or
                                    ' Wood, while MDSS and SPSS match on any material. Example: a
                                    ' 36 Wood UMDSS transom gives 33.75, and a 36 Extruded UMDSS
                                    ' transom reaches the next branch and gives 33.625.
                                    sngReturnValue = oTopWindow.Width - 2.25
                                ElseIf strProfile = "UMDSS" Or strProfile = "URMDSS" _
                                Or strProfile = "USPSS" Or strProfile = "URSPSS" Then
                                    ' URMDSS and URSPSS always take 2.375. UMDSS and USPSS arrive
                                    ' here only when the material test above failed.
                                    sngReturnValue = oTopWindow.Width - 2.375
                                ElseIf strProfile = "UID134" Or strProfile = "UID214" _
                                Or strProfile = "URID134" Or strProfile = "URID214" Then
                                    ' All four ID profiles take 1.75 here. Example: 36 - 1.75 =
                                    ' 34.25.
                                    sngReturnValue = oTopWindow.Width - 1.75
                                ElseIf strProfile = "UCSS706" Or strProfile = "UCSSPO706" Then
                                    sngReturnValue = oTopWindow.Width - 1.875
                                ElseIf strProfile = "UCSS" Or strProfile = "UCSSPOS" _
                                Or strProfile = "UCSSPOM" Or strProfile = "CSS" _
                                Or strProfile = "CSSPO" Then
                                    ' Example: a 36 transom with profile CSS gives 36 - 1.9375 =
                                    ' 34.0625.
                                    sngReturnValue = oTopWindow.Width - 1.9375
                                ElseIf strProfile = "BLSS4" Or strProfile = "BLSS8" _
                                Or strProfile = "134SS" Or strProfile = "134SS-107" Then
                                    ' A profile that matches none of these branches, blank
                                    ' included, leaves 0. With one sash the lookup then falls back
                                    ' to the base width.
                                    sngReturnValue = oTopWindow.Width - 1.5
                                End If
                                ' These factors are subtracted from the frame width in the
                                ' division at the end of this Case. sngLeftRightStileFactor counts
                                ' twice, once for each side.
                                Dim sngLeftRightStileFactor As Single
                                Dim sngRightStileFactor As Single
                                Dim sngSashWidthFactor As Single
                                Dim sngTransomStileFactor As Single
                                Dim intNoOfSashIDT As Integer
                                Dim intNoOfSash As Integer
                                Dim strNoOfSashIDT As String
                                Dim strModifyStilesRails As String
                                Dim strStyleGrade As String
                                ' Both answers come from the top window's Unit group. The stile
                                ' grades, by contrast, are read from each Glass sub unit below.
                                strNoOfSashIDT = GetQuestionCurrentBackEndValue(oTopWindow, "Unit", "Number of Sash in Transom Frame", True, "")
                                strModifyStilesRails = GetQuestionCurrentBackEndValue(oTopWindow, "Unit", "Modify Window Stiles and Rails", True, "")


                                ' Only the exact answers "2/3/4 Sash in 1 Frame" raise the count.
                                ' A blank or any other answer counts as one sash. One sash skips
                                ' the stile factors and keeps the profile-based deduction as the
                                ' result.
                                intNoOfSashIDT = 1
                                Select Case strNoOfSashIDT
                                    Case = "2 Sash in 1 Frame"
                                        intNoOfSashIDT = 2
                                    Case = "3 Sash in 1 Frame"
                                        intNoOfSashIDT = 3
                                    Case = "4 Sash in 1 Frame"
                                        intNoOfSashIDT = 4
                                End Select

                                ' With one sash none of the factor tables run, so no division
                                ' takes place and the profile deduction stands.
                                If intNoOfSashIDT > 1 Then

                                    ' The reset keeps the transom slot at 0 below 3 sash and the
                                    ' sash-width slot at 0 below 4 sash, because only the If
                                    ' blocks further down assign them.
                                    sngRightStileFactor = 0
                                    sngTransomStileFactor = 0
                                    sngSashWidthFactor = 0
                                    sngLeftRightStileFactor = 0

                                    ' One slot per sash, filled in the order FindSubUnits returns
                                    ' the Glass sub units. Slot 0 drives sngRightStileFactor, slot
                                    ' 1 drives sngTransomStileFactor and slot 2 drives
                                    ' sngSashWidthFactor. The grade of the last sash is never
                                    ' read. Slots with no matching Glass sub unit stay Nothing.
                                    ' Nothing compares unequal to every grade name, so its factor
                                    ' ends up 0.
                                    Dim strRightStileGrades(0 To intNoOfSashIDT - 1) As String
                                    For Each strStyleGrade In strRightStileGrades
                                        strStyleGrade = String.Empty
                                    Next

                                    ' intNoOfSash is both the count of grades read so far and the
                                    ' index of the next slot to fill.
                                    intNoOfSash = 0
                                    For Each win As AWindow In CommonConstants.FindSubUnits(oTopWindow, "Glass")
                                        ' Stops once every slot is filled, so any Glass sub units
                                        ' past the sash count are ignored and the array index
                                        ' never goes out of range.
                                        If intNoOfSash > intNoOfSashIDT - 1 Then Exit For
                                        ' Each grade is read from that Glass sub unit's own Unit
                                        ' group, not from the top window.
                                        strRightStileGrades(intNoOfSash) = GetQuestionCurrentBackEndValue(win, "Unit", "Specify Right Stile", True, "")
                                        intNoOfSash = intNoOfSash + 1
                                    Next
                                    ' Outswing and everything else take separate factor tables.
                                    ' Any Operation answer other than "Outswing", blank included,
                                    ' uses the 0.8125 table in the Else branch.
                                    If strR15 = "Outswing" Then
                                        ' Heritage and Ultra have per-series values here. Classic
                                        ' Outswing takes the fixed 1.125 left/right factor and no
                                        ' right-stile factor in the Else below.
                                        If oTopWindow.SeriesName = "Heritage Series" Or oTopWindow.SeriesName = "Ultra Series" Then
                                            ' "No" or a blank answer means unmodified stiles. Any
                                            ' other answer switches to the per-sash grades read
                                            ' above.
                                            If strModifyStilesRails = "No" Or strModifyStilesRails = "" Then
                                                ' Wide Stiles uses 1.1875 per side in both series,
                                                ' and the two series differ only in the right-stile
                                                ' factor.
                                                If strR22 = "Wide Stiles" Then
                                                    sngLeftRightStileFactor = 1.1875
                                                    If oTopWindow.SeriesName = "Heritage Series" Then
                                                        ' Example: a Heritage Wide Stiles unit with 2 sash
                                                        ' in a 72 frame gives (72 - 2.375 - 1.0625) / 2 =
                                                        ' 34.28125.
                                                        sngRightStileFactor = 1.0625   '1.375 - 0.3125
                                                    Else
                                                        sngRightStileFactor = 1   '1.3125 - 0.3125
                                                    End If
                                                Else
                                                    ' Example: a Heritage Outswing unit with 2 sash in a
                                                    ' 72 frame gives (72 - 2.25) / 2 = 34.875. Ultra
                                                    ' takes 1.1875 per side and gives 34.8125.
                                                    If oTopWindow.SeriesName = "Heritage Series" Then
                                                        sngLeftRightStileFactor = 1.125 '1.375 - 0.25 which is the reduced width ot top, middle, and bottom raills for the right left
                                                    Else
                                                        sngLeftRightStileFactor = 1.1875
                                                    End If
                                                    sngRightStileFactor = 0
                                                End If
                                                ' With unmodified stiles, the right-stile factor is
                                                ' copied into the transom slot from 3 sash up and
                                                ' into the sash-width slot from 4 sash up. The
                                                ' number of extra stiles subtracted therefore grows
                                                ' with the sash count.
                                                If intNoOfSashIDT > 2 Then
                                                    sngTransomStileFactor = sngRightStileFactor
                                                End If
                                                If intNoOfSashIDT > 3 Then
                                                    sngSashWidthFactor = sngRightStileFactor
                                                End If
                                            Else
                                                ' When stiles are modified, each slot is set from
                                                ' that sash's "Specify Right Stile" answer. Only
                                                ' "Standard Right Wide Stile" adds a factor.
                                                ' Regular, plain standard and unknown grades all
                                                ' give 0.
                                                If strRightStileGrades(0) = "Standard Right Regular Stile" Or strRightStileGrades(0) = "Standard Right Stile" Then
                                                    ' A regular or plain standard grade in slot 0 gives
                                                    ' the same factors as unmodified non-wide stiles.
                                                    If oTopWindow.SeriesName = "Heritage Series" Then
                                                        sngLeftRightStileFactor = 1.125 '1.375 - 0.25 which is the reduced width ot top, middle, and bottom raills for the right left
                                                    Else
                                                        sngLeftRightStileFactor = 1.1875
                                                    End If
                                                    sngRightStileFactor = 0
                                                ElseIf strRightStileGrades(0) = "Standard Right Wide Stile" Then
                                                    ' A wide grade in slot 0 gives the same factors as
                                                    ' unmodified Wide Stiles.
                                                    sngLeftRightStileFactor = 1.1875
                                                    If oTopWindow.SeriesName = "Heritage Series" Then
                                                        sngRightStileFactor = 1.0625   '1.375 - 0.3125
                                                    Else
                                                        sngRightStileFactor = 1   '1.3125 - 0.3125
                                                    End If
                                                Else
                                                    ' An unrecognised grade, or an empty slot, is
                                                    ' handled like a regular stile.
                                                    sngRightStileFactor = 0
                                                    If oTopWindow.SeriesName = "Heritage Series" Then
                                                        sngLeftRightStileFactor = 1.125 '1.375 - 0.25 which is the reduced width ot top, middle, and bottom raills for the right left
                                                    Else
                                                        sngLeftRightStileFactor = 1.1875
                                                    End If
                                                End If

                                                If intNoOfSashIDT > 2 Then
                                                    ' Slot 1 is read only from 3 sash up. It sets only
                                                    ' the transom factor and leaves the left/right
                                                    ' factor as slot 0 set it.
                                                    If strRightStileGrades(1) = "Standard Right Regular Stile" Or strRightStileGrades(1) = "Standard Right Stile" Then
                                                        sngTransomStileFactor = 0
                                                    ElseIf strRightStileGrades(1) = "Standard Right Wide Stile" Then
                                                        If oTopWindow.SeriesName = "Heritage Series" Then
                                                            sngTransomStileFactor = 1.0625   '1.375 - 0.3125
                                                        Else
                                                            sngTransomStileFactor = 1   '1.3125 - 0.3125
                                                        End If
                                                    Else
                                                        sngTransomStileFactor = 0
                                                    End If
                                                End If

                                                If intNoOfSashIDT > 3 Then
                                                    ' Slot 2 is read only at 4 sash and sets only the
                                                    ' sash-width factor.
                                                    If strRightStileGrades(2) = "Standard Right Regular Stile" Or strRightStileGrades(2) = "Standard Right Stile" Then
                                                        sngSashWidthFactor = 0
                                                    ElseIf strRightStileGrades(2) = "Standard Right Wide Stile" Then
                                                        If oTopWindow.SeriesName = "Heritage Series" Then
                                                            sngSashWidthFactor = 1.0625   '1.375 - 0.3125
                                                        Else
                                                            sngSashWidthFactor = 1   '1.3125 - 0.3125
                                                        End If
                                                    Else
                                                        sngSashWidthFactor = 0
                                                    End If
                                                End If


                                            End If
                                        Else
                                            ' Example: a Classic Outswing unit with 2 sash in a 72
                                            ' frame gives (72 - 2.25) / 2 = 34.875, the same as
                                            ' Heritage with standard stiles.
                                            sngLeftRightStileFactor = 1.125
                                            sngRightStileFactor = 0

                                            If intNoOfSashIDT > 2 Then
                                                ' sngRightStileFactor is 0 here, so these copies
                                                ' keep the transom and sash-width factors at 0 as
                                                ' well.
                                                sngTransomStileFactor = sngRightStileFactor
                                            End If
                                            If intNoOfSashIDT > 3 Then
                                                sngSashWidthFactor = sngRightStileFactor
                                            End If

                                        End If
                                    Else
                                        ' Non-Outswing units always take 0.8125 per side. Only
                                        ' Wide Stiles, or a "Standard Right Wide Stile" grade when
                                        ' stiles are modified, adds 0.8125 per extra stile.
                                        sngLeftRightStileFactor = 0.8125
                                        ' This uses the same "No" or blank test for unmodified
                                        ' stiles as the Outswing tables.
                                        If strModifyStilesRails = "No" Or strModifyStilesRails = "" Then
                                            If strR22 = "Wide Stiles" Then
                                                ' Example: an Inswing Wide Stiles unit with 2 sash
                                                ' in a 72 frame gives (72 - 1.625 - 0.8125) / 2 =
                                                ' 34.78125. Without Wide Stiles it gives 35.1875.
                                                sngRightStileFactor = 0.8125
                                            Else
                                                sngRightStileFactor = 0
                                            End If
                                            If intNoOfSashIDT > 2 Then
                                                sngTransomStileFactor = sngRightStileFactor
                                            End If
                                            If intNoOfSashIDT > 3 Then
                                                sngSashWidthFactor = sngRightStileFactor
                                            End If

                                        Else
                                            ' In the modified case each slot gives 0.8125 only for
                                            ' "Standard Right Wide Stile". Every other grade, or
                                            ' an empty slot, gives 0.
                                            If strRightStileGrades(0) = "Standard Right Regular Stile" Or strRightStileGrades(0) = "Standard Right Stile" Then
                                                sngRightStileFactor = 0
                                            ElseIf strRightStileGrades(0) = "Standard Right Wide Stile" Then
                                                sngRightStileFactor = 0.8125
                                            Else
                                                sngRightStileFactor = 0
                                            End If
                                            If intNoOfSashIDT > 2 Then
                                                If strRightStileGrades(1) = "Standard Right Regular Stile" Or strRightStileGrades(1) = "Standard Right Stile" Then
                                                    sngTransomStileFactor = 0
                                                ElseIf strRightStileGrades(1) = "Standard Right Wide Stile" Then
                                                    sngTransomStileFactor = 0.8125
                                                Else
                                                    sngTransomStileFactor = 0
                                                End If
                                            End If
                                            If intNoOfSashIDT > 3 Then
                                                If strRightStileGrades(2) = "Standard Right Regular Stile" Or strRightStileGrades(2) = "Standard Right Stile" Then
                                                    sngSashWidthFactor = 0
                                                ElseIf strRightStileGrades(2) = "Standard Right Wide Stile" Then
                                                    sngSashWidthFactor = 0.8125
                                                Else
                                                    sngSashWidthFactor = 0
                                                End If
                                            End If
                                        End If
                                    End If

                                    ' This runs after the series and operation tables and
                                    ' overwrites their factors. When CC_RunTransomProfiles is true
                                    ' and the profile is one of the four ID profiles, these values
                                    ' win whatever the series or operation.
                                    If strProfile <> "" Then
                                        ' The override runs only when a profile was read and
                                        ' CC_RunTransomProfiles returns True for the top window.
                                        ' Without it the series and operation factors stand.
                                        If CC_RunTransomProfiles(oTopWindow) Then
                                            ' Only these four ID profiles are overridden. Any
                                            ' other profile keeps the factors from the tables
                                            ' above.
                                            If strProfile = "UID134" Or strProfile = "URID134" Or strProfile = "UID214" Or strProfile = "URID214" Then
                                                If strModifyStilesRails = "No" Or strModifyStilesRails = "" Then
                                                    ' The unmodified ID-profile case uses 0.875 per side
                                                    ' and 0.8125 for each extra stile. Example: 3 sash
                                                    ' in a 72 frame gives (72 - 1.75 - 0.8125 - 0.8125)
                                                    ' / 3 = 22.875.
                                                    sngLeftRightStileFactor = 0.875
                                                    sngRightStileFactor = 0.8125
                                                    If intNoOfSashIDT > 2 Then
                                                        sngTransomStileFactor = sngRightStileFactor
                                                    End If
                                                    If intNoOfSashIDT > 3 Then
                                                        sngSashWidthFactor = sngRightStileFactor
                                                    End If
                                                Else
                                                    ' The modified ID-profile path does not assign
                                                    ' sngLeftRightStileFactor, so the side factor from
                                                    ' the series and operation tables above is kept.
                                                    If strRightStileGrades(0) = "Standard Right Regular Stile" Or strRightStileGrades(0) = "Standard Right Stile" Then
                                                        sngRightStileFactor = 0
                                                    ElseIf strRightStileGrades(0) = "Standard Right Wide Stile" Then
                                                        ' Example: an Inswing unit, side factor 0.8125, with
                                                        ' 2 sash in a 72 frame and a wide grade in slot 0
                                                        ' gives (72 - 1.625 - 0.84375) / 2 = 34.765625.
                                                        sngRightStileFactor = 0.84375
                                                    Else
                                                        sngRightStileFactor = 0
                                                    End If
                                                    If intNoOfSashIDT > 2 Then
                                                        If strRightStileGrades(1) = "Standard Right Regular Stile" Or strRightStileGrades(1) = "Standard Right Stile" Then
                                                            sngTransomStileFactor = 0
                                                        ElseIf strRightStileGrades(1) = "Standard Right Wide Stile" Then
                                                            sngTransomStileFactor = 0.84375
                                                        Else
                                                            sngTransomStileFactor = 0
                                                        End If
                                                    End If
                                                    If intNoOfSashIDT > 3 Then
                                                        If strRightStileGrades(2) = "Standard Right Regular Stile" Or strRightStileGrades(2) = "Standard Right Stile" Then
                                                            sngSashWidthFactor = 0
                                                        ElseIf strRightStileGrades(2) = "Standard Right Wide Stile" Then
                                                            sngSashWidthFactor = 0.84375
                                                        Else
                                                            sngSashWidthFactor = 0
                                                        End If
                                                    End If
                                                End If
                                            End If
                                        End If
                                    End If

                                    ' This replaces the profile-based value computed above,
                                    ' because it starts again from the full top window width.
                                    ' Example: Heritage Outswing with Wide Stiles, unmodified
                                    ' stiles, 3 sash and a 96 wide frame. Left/right is 1.1875,
                                    ' right is 1.0625, transom is 1.0625 and sash width is 0. That
                                    ' gives (96 - 2.375 - 1.0625 - 1.0625 - 0) / 3 = 30.5.
                                    sngReturnValue = (oTopWindow.Width - (sngLeftRightStileFactor * 2) - _
                                                                   sngRightStileFactor - _
                                                                   sngTransomStileFactor - _
                                                                   sngSashWidthFactor) / intNoOfSashIDT
                                End If
                            Case = "Sliding Door", "SingleSlidingDoor", "DoubleSlidingDoor", "TripleSlidingDoor", "QuadSlidingDoor"
                                ' Overlap products return the shape's own width. When the top
                                ' window is not itself a Shape, the last Shape sub unit in the
                                ' loop supplies the value.
                                If IsStileAndRailOverlapProduct(oTopWindow) Then
                                    ' When the top window is not itself a Shape, the value comes
                                    ' from the sub units that GetByType returns for
                                    ' SubUnitTypes.Shape. If there are none, it stays 0 and falls
                                    ' back.
                                    If oTopWindow.SubUnitType = SubUnitTypes.Shape Then
                                        sngReturnValue = oTopWindow.Width
                                    Else
                                        For Each shaped As AWindow In oTopWindow.SubUnits.GetByType(SubUnitTypes.Shape)
                                            '// Check that the active door is whats being used to calculate the OSM
                                            If shaped.SubUnitType = SubUnitTypes.Shape Then
                                                sngReturnValue = shaped.Width
                                            End If
                                        Next
                                    End If
                                Else
                                    ' Without overlap, the offset depends only on Panel Style.
                                    ' Example: a 30 sub unit gives 38.25 with Wide Stiles,
                                    ' otherwise 35.
                                    If strR22 = "Wide Stiles" Then
                                        sngReturnValue = sngWidth + 8.25
                                    Else
                                        ' Example: a 30 sub unit without Wide Stiles gives 35. The
                                        ' sash material is not consulted for the door itself.
                                        sngReturnValue = sngWidth + 5
                                    End If
                                End If
                            Case = "Sliding Door Sidelite"
                                If IsStileAndRailOverlapProduct(oTopWindow) Then
                                    If oTopWindow.SubUnitType = SubUnitTypes.Shape Then
                                        sngReturnValue = oTopWindow.Width
                                    Else
                                        For Each shaped As AWindow In oTopWindow.SubUnits.GetByType(SubUnitTypes.Shape)
                                            '// Check that the active door is whats being used to calculate the OSM
                                            If oTopWindow.SubUnitType = SubUnitTypes.Shape Then
                                                sngReturnValue = shaped.Width
                                            End If
                                        Next
                                    End If
                                Else
                                    ' The sidelite adds a material split the door itself does not
                                    ' have. Non-wide Extruded takes 5, anything else takes
                                    ' 4.96875.
                                    If strR22 = "Wide Stiles" Then
                                        sngReturnValue = sngWidth + 8.25
                                    ElseIf strR24 = "Extruded" Then
                                        sngReturnValue = sngWidth + 5
                                    Else
                                        ' Example: a 30 non-Extruded sidelite without Wide Stiles
                                        ' gives 30 + 4.96875 = 34.96875.
                                        sngReturnValue = sngWidth + 4.96875
                                    End If
                                End If
                            ' The sliding transom uses the same guarded Profile read and deduction
                            ' chain as the swinging transom, and then only divides evenly, with no
                            ' stile factor tables.
                            Case = "Sliding Door Transom"
                                Dim strProfile As String
                                Dim strNoOfSashIDT As String
                                Dim intNoOfSashIDT As Integer
                                Dim sngSashWidthFactor As Single
                                strProfile = ""

                                If oTopWindow.QuestionGroups("Unit") IsNot Nothing Then
                                    If oTopWindow.QuestionGroups("Unit").Questions("Profile") IsNot Nothing Then
                                        If oTopWindow.QuestionGroups("Unit").Questions("Profile").Visible Then
                                            strProfile = oTopWindow.QuestionGroups("Unit").Questions("Profile").CurrentStringValue.ToString
                                        End If
                                    End If
                                End If
                                ' Same precedence as the swinging door transom: "URDHSS" needs
                                ' Extruded to match here, the other DH profiles match on any
                                ' material. Unlike the swinging transom list, only UID134 takes
                                ' the 1.75 deduction. UID214, URID134 and URID214 match no rule
                                ' here.
                                If strProfile = "URDHSS" And strR24 = "Extruded" Or strProfile = "UDH134" _
                                Or strProfile = "UDH134B" Or strProfile = "DH134" Or strProfile = "DH134B" Then
                                    ' Example: a 60 sliding transom with profile DH134 and one
                                    ' sash gives 60 - 1.625 = 58.375.
                                    sngReturnValue = oTopWindow.Width - 1.625
                                ElseIf strProfile = "URDHSS" And strR24 = "Wood" Then
                                    sngReturnValue = oTopWindow.Width - 1.5
                                ElseIf (strProfile = "UMDSS" Or strProfile = "USPSS") _
                                And (strR24 = "Roll Formed" Or strR24 = "Wood") _
                                Or strProfile = "MDSS" Or strProfile = "SPSS" Then
                                    sngReturnValue = oTopWindow.Width - 2.25
                                ElseIf strProfile = "UMDSS" Or strProfile = "URMDSS" _
                                Or strProfile = "USPSS" Or strProfile = "URSPSS" Then
                                    sngReturnValue = oTopWindow.Width - 2.375
                                ElseIf strProfile = "UID134" Then
                                    sngReturnValue = oTopWindow.Width - 1.75
                                ElseIf strProfile = "UCSS706" Or strProfile = "UCSSPO706" Then
                                    sngReturnValue = oTopWindow.Width - 1.875
                                ElseIf strProfile = "UCSS" Or strProfile = "UCSSPOS" _
                                Or strProfile = "UCSSPOM" Or strProfile = "CSS" _
                                Or strProfile = "CSSPO" Then
                                    sngReturnValue = oTopWindow.Width - 1.9375
                                ElseIf strProfile = "BLSS4" Or strProfile = "BLSS8" _
                                Or strProfile = "134SS" Or strProfile = "134SS-107" Then
                                    sngReturnValue = oTopWindow.Width - 1.5
                                End If

                                ' The count is parsed the same way as for the swinging transom:
                                ' only the exact "2/3/4 Sash in 1 Frame" answers raise it above
                                ' one.
                                strNoOfSashIDT = GetQuestionCurrentBackEndValue(oTopWindow, "Unit", "Number of Sash in Transom Frame", True, "")
                                intNoOfSashIDT = 1
                                Select Case strNoOfSashIDT
                                    Case = "2 Sash in 1 Frame"
                                        intNoOfSashIDT = 2
                                    Case = "3 Sash in 1 Frame"
                                        intNoOfSashIDT = 3
                                    Case = "4 Sash in 1 Frame"
                                        intNoOfSashIDT = 4
                                End Select
                                If intNoOfSashIDT > 1 Then
                                    sngSashWidthFactor = 0
                                    ' sngSashWidthFactor is 0 here, so the profile value is simply
                                    ' split evenly. Example: UDH134 on a 72 frame with 2 sash
                                    ' gives (72 - 1.625) / 2 = 35.1875.
                                    sngReturnValue = (sngReturnValue - (sngSashWidthFactor * (intNoOfSashIDT - 1))) / intNoOfSashIDT
                                End If

                            Case = "Tilt-Turn"
                                ' Tilt-Turn is sized only for Heritage and Ultra. Classic leaves 0
                                ' and falls back to the sub-unit width.
                                If blnIsHeritage Then
                                    ' Example: a 30 Heritage Tilt-Turn gives 35.578125, and a 30
                                    ' Ultra gives 34.9375.
                                    sngReturnValue = sngWidth + 5.578125
                                ElseIf blnIsUltra Then
                                    sngReturnValue = sngWidth + 4.9375
                                End If

                            Case = "Lift and Slide Door", "Multi Slide Door"
                                ' Unlike the slab loops, this exits on the first sub unit whose
                                ' name contains "Panel", so the earliest match wins.
                                If oTopWindow.SubUnitName.Contains("Panel") Then
                                    ' When the top window's own name contains "Panel", its full
                                    ' width is returned and no sub unit is examined.
                                    sngReturnValue = oTopWindow.Width
                                Else
                                    ' This loop visits all sub units, not just those that
                                    ' GetByType returns for Shape, so any sub unit whose name
                                    ' contains "Panel" can supply the width.
                                    For Each win As AWindow In oTopWindow.SubUnits
                                        If win.SubUnitName.Contains("Panel") Then
                                            sngReturnValue = win.Width
                                            Exit For
                                        End If
                                    Next
                                End If
                        End Select
                    Case = "Advantage Series"
                        ' Advantage ignores product and sub units and always deducts 1.75 from the
                        ' top window width.
                        sngReturnValue = oTopWindow.Width - 1.75
                    ' Vivante lists only casements, the exterior swinging door and the lift and
                    ' multi slide doors. Any other Vivante product falls back.
                    Case = "Vivante Windows and Doors"
                        Select Case strProduct
                            Case = "Casement", "French Casement"
                                ' Example: a 20 Vivante casement sub unit gives 20 + 3.953125 * 2
                                ' - 1 = 26.90625. When CC_IsFrenchCasement is true it becomes
                                ' 27.078125.
                                Dim sngSashStileWidth As Single = 3.953125
                                sngReturnValue = sngWidth + sngSashStileWidth * 2 - 1
                                If blnIsFrenchCasement Then
                                    sngReturnValue = sngReturnValue + 0.171875
                                End If
                            Case = "Exterior Swinging Door"
                                Dim sngDoorStileWidth As Single = 4
                                ' Example: a 30 Vivante door sub unit gives 30 + 4 * 2 - 1 = 37.
                                sngReturnValue = sngWidth + sngDoorStileWidth * 2 - 1
                            ' Vivante lift and multi slide doors follow the same first-panel rule
                            ' as the Heritage group.
                            Case = "Lift and Slide Door", "Multi Slide Door"
                                If oTopWindow.SubUnitName.Contains("Panel") Then
                                    sngReturnValue = oTopWindow.Width
                                Else
                                    For Each win As AWindow In oTopWindow.SubUnits
                                        If win.SubUnitName.Contains("Panel") Then
                                            sngReturnValue = win.Width
                                            Exit For
                                        End If
                                    Next
                                End If
                        End Select
                    ' Many of the VistaLuxe door rules repeat the Heritage group rules, but they
                    ' take no fiberglass split and no profile table.
                    Case = "VistaLuxe Collection"
                        Select Case strProduct
                            Case = "Casement", "Awnings"
                                ' Example: a 24 VistaLuxe casement or awning sub unit gives 24 +
                                ' 2.1875 = 26.1875.
                                sngReturnValue = sngWidth + 2.1875
                            Case = "Direct Set"
                                ' Here "Direct Set" is the product name, which is tested
                                ' separately from the Frame Type answer checked near the start.
                                sngReturnValue = oTopWindow.Width
                            ' Unlike the Heritage slab loop, this loop visits all sub units and
                            ' exits on the first name containing "Slab", so the earliest slab
                            ' wins.
                            Case = "Swinging Door Transom", "Exterior Swinging Door"
                                If strR21 <> "Direct Set" Then
                                    If oTopWindow.SubUnitName.Contains("Slab") Then
                                        sngReturnValue = oTopWindow.Width
                                    Else
                                        For Each win As AWindow In oTopWindow.SubUnits
                                            If win.SubUnitName.Contains("Slab") Then
                                                sngReturnValue = win.Width
                                                Exit For
                                            End If
                                        Next
                                    End If
                                Else
                                    sngReturnValue = oTopWindow.Width
                                End If
                            ' Folding units keep the last slab among the Shape sub units, the same
                            ' way the Heritage branch does.
                            Case = "Folding Door", "Folding Window"
                                If oTopWindow.SubUnitName.Contains("Slab") Then
                                    sngReturnValue = oTopWindow.Width
                                Else
                                    For Each compo As AWindow In oTopWindow.SubUnits.GetByType(SubUnitTypes.Shape)
                                        If compo.SubUnitName.Contains("Slab") Then sngReturnValue = compo.Width
                                    Next
                                End If
                            Case = "Sliding Door", "SingleSlidingDoor", "DoubleSlidingDoor", "TripleSlidingDoor", "QuadSlidingDoor"
                                If IsStileAndRailOverlapProduct(oTopWindow) Then
                                    If oTopWindow.SubUnitType = SubUnitTypes.Shape Then
                                        sngReturnValue = oTopWindow.Width
                                    Else
                                        For Each shaped As AWindow In oTopWindow.SubUnits.GetByType(SubUnitTypes.Shape)
                                            If shaped.SubUnitType = SubUnitTypes.Shape Then
                                                sngReturnValue = shaped.Width
                                            End If
                                        Next
                                    End If
                                Else
                                    ' Example: a 30 VistaLuxe sliding door sub unit gives 38.25
                                    ' with Wide Stiles and 35 otherwise, the same values as the
                                    ' Heritage table.
                                    If strR22 = "Wide Stiles" Then
                                        sngReturnValue = sngWidth + 8.25
                                    Else
                                        sngReturnValue = sngWidth + 5
                                    End If
                                End If
                            Case = "Sliding Door Sidelite"
                                If IsStileAndRailOverlapProduct(oTopWindow) Then
                                    If oTopWindow.SubUnitType = SubUnitTypes.Shape Then
                                        sngReturnValue = oTopWindow.Width
                                    Else
                                        For Each shaped As AWindow In oTopWindow.SubUnits.GetByType(SubUnitTypes.Shape)
                                            If oTopWindow.SubUnitType = SubUnitTypes.Shape Then
                                                sngReturnValue = shaped.Width
                                            End If
                                        Next
                                    End If
                                ElseIf strR22 = "Wide Stiles" Then
                                    sngReturnValue = sngWidth + 8.25
                                ElseIf strR24 = "Extruded" Then
                                    sngReturnValue = sngWidth + 5
                                Else
                                    ' As in the Heritage table, a non-wide Extruded sidelite takes
                                    ' 5 and any other material takes 4.96875.
                                    sngReturnValue = sngWidth + 4.96875
                                End If
                            Case = "Sliding Door Transom"
                                Dim strNoOfSashIDT As String
                                Dim intNoOfSashIDT As Integer
                                Dim sngSashWidthFactor As Single
                                ' VistaLuxe transoms always deduct 2.375 from the frame width,
                                ' without reading Profile. Example: one sash in a 60 frame gives
                                ' 57.625.
                                sngReturnValue = oTopWindow.Width - 2.375
                                strNoOfSashIDT = GetQuestionCurrentBackEndValue(oTopWindow, "Unit", "Number of Sash in Transom Frame", True, "")
                                intNoOfSashIDT = 1
                                Select Case strNoOfSashIDT
                                    Case = "2 Sash in 1 Frame"
                                        intNoOfSashIDT = 2
                                    Case = "3 Sash in 1 Frame"
                                        intNoOfSashIDT = 3
                                    Case = "4 Sash in 1 Frame"
                                        intNoOfSashIDT = 4
                                End Select
                                If intNoOfSashIDT > 1 Then
                                    sngSashWidthFactor = 0
                                    ' sngSashWidthFactor is 0 here, so the 2.375-reduced width is
                                    ' split evenly. Example: a 60 frame with 2 sash gives (60 -
                                    ' 2.375) / 2 = 28.8125.
                                    sngReturnValue = (sngReturnValue - (sngSashWidthFactor * (intNoOfSashIDT - 1))) / intNoOfSashIDT
                                End If
                            ' The same first-panel rule again, so the earliest sub unit whose name
                            ' contains "Panel" supplies the width.
                            Case = "Lift and Slide Door", "Multi Slide Door"
                                If oTopWindow.SubUnitName.Contains("Panel") Then
                                    sngReturnValue = oTopWindow.Width
                                Else
                                    For Each win As AWindow In oTopWindow.SubUnits
                                        If win.SubUnitName.Contains("Panel") Then
                                            sngReturnValue = win.Width
                                            Exit For
                                        End If
                                    Next
                                End If
                        End Select
                End Select
                ' Same fallback as the other lookups: with no matching rule, return the unadjusted
                ' base width.
                If sngReturnValue = 0 Then Return sngWidth

            Case = "Sash OSM Height"
                ' Same base selection as the width lookup: first sub unit height, or the unit's
                ' own height when it has no sub units.
                If oTopWindow.SubUnits.Count <> 0 Then
                    sngHeight = oTopWindow.SubUnits(0).Height
                Else
                    sngHeight = oTopWindow.Height
                End If

                Select Case strSeries
                    Case = "Latitude Series"
                        Select Case strProduct
                            Case = "Casement", "Awnings"
                                ' Example: a 40 Latitude casement or awning gives 40 + 3.6875 =
                                ' 43.6875.
                                sngReturnValue = sngHeight + 3.6875
                            Case = "Basement"
                                sngReturnValue = sngHeight + 1.5
                            Case Else
                                ' Latitude height has no one-wide case. Any sliding unit takes
                                ' 3.75, and an exterior door takes 6.625 only when it is not
                                ' sliding.
                                If blnHasSidelites Then
                                    ' Example: a 40 Latitude sliding unit gives 43.75, and a 40
                                    ' non-sliding exterior door gives 46.625.
                                    sngReturnValue = sngHeight + 3.75
                                ElseIf blnIsExteriorDoor Then
                                    sngReturnValue = sngHeight + 6.625
                                End If
                        End Select

                    Case = "Windquest Series"
                        Select Case strProduct
                            Case = "Casement", "Awnings"
                                sngReturnValue = sngHeight + 3.734375
                            Case Else
                                If blnHasSidelites Then
                                    ' Windquest sliding height takes 9.515625, slightly less than
                                    ' its width offset of 9.59375. Example: 40 + 9.515625 =
                                    ' 49.515625.
                                    sngReturnValue = sngHeight + 9.515625
                                End If
                        End Select

                    Case = "Forgent Series"
                        Select Case strProduct
                            Case = "Casement", "Awnings", "Casement/Awning Picture Sash Set"
                                sngReturnValue = sngHeight + 3.172
                            Case = "Double Hung Studio Sash Set"
                                sngReturnValue = sngHeight + 2.531
                            Case = "Sliding Window"
                                strSashInteriorFinish = GetSpeciesFinishColorDescription(oTopWindow, "Sash", "Interior", True).Finish
                                ' As in the width lookup, the Forgent 2.0 sliding window takes
                                ' 2.531 and other Forgent sliding windows take 2.5.
                                If CC_IsForgent2_0(oW) = True Then
                                    sngReturnValue = sngHeight + 2.531
                                Else
                                    sngReturnValue = sngHeight + 2.5
                                End If

                        End Select
                    Case = "Teutonic Series"
                        If blnHasSidelites Then
                            ' Example: a 40 Teutonic sliding unit gives 45.713, against 5.659
                            ' added for width.
                            sngReturnValue = sngHeight + 5.713
                        End If
                    Case = "Heritage Series", "Classic Series", "Ultra Series"
                        Select Case strProduct
                            Case = "Casement", "Awnings"
                                ' Casement and awning heights follow the same Push Out, material
                                ' and vintage rule and the same offsets as the width.
                                If strR18.Contains("Push Out") = False Then
                                    If strR24 = "Extruded" Then
                                        If strR24 = "Extruded" Then
                                            If strR19 = "" Or strR19 = "#706" Or strR19 = "#706S" Or strR19 = "#706S / Pre-#214 Euro Hinge Locations" Or strR19 = "#706 / Pre-#214 Euro Hinge Locations" Then
                                                sngReturnValue = sngHeight + 3.5
                                            Else
                                                sngReturnValue = sngHeight + 2.8125
                                            End If
                                        End If
                                    Else
                                        sngReturnValue = sngHeight + 2.8125
                                    End If
                                ElseIf strR18.Contains("Push Out") = True Then
                                    sngReturnValue = sngHeight + 4.25
                                End If
                            Case = "French Casement"
                                If strR18.Contains("Push Out") = False Then
                                    If strR24 = "Extruded" Then
                                        If strR24 = "Extruded" Then
                                            If strR19 = "" Or strR19 = "#706" Or strR19 = "#706S" Or strR19 = "#706S / Pre-#214 Euro Hinge Locations" Or strR19 = "#706 / Pre-#214 Euro Hinge Locations" Then
                                                ' French casement height uses 3.34375 where the
                                                ' width uses 3.5. The other branches match the width
                                                ' rule.
                                                sngReturnValue = sngHeight + 3.34375
                                            Else
                                                sngReturnValue = sngHeight + 2.8125
                                            End If
                                        End If
                                    Else
                                        sngReturnValue = sngHeight + 2.8125
                                    End If
                                ElseIf strR18.Contains("Push Out") = True Then
                                    sngReturnValue = sngHeight + 4.25
                                End If
                            Case = "Casement/Awning Picture", "Casement/Awning Transom"
                                If strR18.Contains("Push Out") = False Then
                                    If strR24 = "Extruded" Then
                                        If strR24 = "Extruded" Then
                                            ' As in the width lookup, only Ultra can take 3.5 for
                                            ' picture and transom casements, and only with a
                                            ' blank, "#706" or "#706S" vintage.
                                            If blnIsUltra Then
                                                If strR19 = "" Or strR19 = "#706" Or strR19 = "#706S" Then
                                                    sngReturnValue = sngHeight + 3.5
                                                Else
                                                    sngReturnValue = sngHeight + 2.8125
                                                End If
                                            Else
                                                sngReturnValue = sngHeight + 2.8125
                                            End If
                                        End If
                                    Else
                                        sngReturnValue = sngHeight + 2.8125
                                    End If
                                ElseIf strR18.Contains("Push Out") = True Then
                                    sngReturnValue = sngHeight + 4.25
                                End If
                            ' Inswing casements use different width and height offsets: 4.5 here
                            ' against 2.9375 for width.
                            Case = "Inswing Casement", "Inswing French Casement"
                                sngReturnValue = sngHeight + 4.5
                            Case = "Double/Single Hung Studio"
                                Select Case True
                                    Case = strR18.Contains("Traditional")
                                        ' Unlike the studio width, Traditional and Sterling studio
                                        ' heights differ. Example: 40 gives 44.734375 for
                                        ' Traditional and 44.71875 for Sterling.
                                        sngReturnValue = sngHeight + 4.734375
                                    Case = strR18.Contains("Sterling")
                                        sngReturnValue = sngHeight + 4.71875
                                    Case = strR18.Contains("Magnum")
                                        sngReturnValue = sngHeight + 5.1875
                                    Case = strR18.Contains("Majesta")
                                        sngReturnValue = sngHeight + 5.25
                                End Select
                            Case = "Double/Single Hung Transom"
                                Select Case True
                                    Case = strR18.Contains("Traditional")
                                        ' The transom heights use exactly the same four offsets as
                                        ' the transom widths.
                                        sngReturnValue = sngHeight + 3.875
                                    Case = strR18.Contains("Sterling")
                                        sngReturnValue = sngHeight + 3.875
                                    Case = strR18.Contains("Magnum")
                                        sngReturnValue = sngHeight + 4.125
                                    Case = strR18.Contains("Majesta")
                                        sngReturnValue = sngHeight + 3.25
                                End Select
                            ' All four sliding window products share one height offset whatever
                            ' the model.
                            Case = "Single Sliding Window", "Double Sliding Window", "Triple Sliding Window", "Quad Sliding Window"
                                sngReturnValue = sngHeight + 2.625
                            Case = "Folding Door", "Folding Window", "Exterior Swinging Door", "Commercial Swinging Door", "Pivot Door"
                                ' The non-fiberglass door height mirrors the width rule, taking
                                ' the slab's Height instead of its Width.
                                If strR24 <> "Fiberglass" Then
                                    If Not oTopWindow.SubUnitName.Contains("Slab") Then
                                        For Each compo As AWindow In oTopWindow.SubUnits.GetByType(SubUnitTypes.Shape)
                                            If compo.SubUnitName.Contains("Slab") Then sngReturnValue = compo.Height
                                        Next
                                    Else
                                        ' When the top window itself is a slab, its own full
                                        ' height is returned with no offset.
                                        sngReturnValue = oTopWindow.Height
                                    End If
                                ElseIf strR24 = "Fiberglass" Then
                                    ' Door Sill is read from ParentWrapping's "Casing-Jambs-Trim"
                                    ' group, not from the unit. Example: an 82 Inswing door with
                                    ' "Adjustable Wood Cap" gives 79.5.
                                    strDoorSill = GetQuestionCurrentBackEndValue(oTopWindow.ParentWrapping, "Casing-Jambs-Trim", "Door Sill", True, "")
                                    ' Example: an 82 Inswing fiberglass door gives 80 with the ADA
                                    ' sill with thermal break, and 79.28125 with any other sill,
                                    ' blank included.
                                    If strR15 = "Inswing" Then
                                        Select Case strDoorSill
                                            Case = "Adjustable Wood Cap"
                                                sngReturnValue = oTopWindow.Height - 2.5
                                            Case = "ADA-compliant w/ Thermal Break"
                                                sngReturnValue = oTopWindow.Height - 2
                                            Case Else
                                                sngReturnValue = oTopWindow.Height - 2.71875
                                        End Select
                                    ElseIf strR15 = "Outswing" And CC_IsNewKDoorPanels(oTopWindow) = False And CC_IsCGImyQ(oTopWindow) = False Then
                                        ' Example: an 82 Outswing door with "Aluminum Low Profile"
                                        ' gives 79.6875. VB's And evaluates both CC_ calls even
                                        ' when the first comparison is False.
                                        Select Case strDoorSill
                                            Case = "Aluminum Low Profile"
                                                sngReturnValue = oTopWindow.Height - 2.3125
                                            Case = "ADA-compliant w/ Thermal Break"
                                                sngReturnValue = oTopWindow.Height - 2.15625
                                            Case = "ADA-compliant w/o Thermal Break"
                                                sngReturnValue = oTopWindow.Height - 1.90625
                                            Case Else
                                                ' Example: an 82 Outswing door with an unlisted
                                                ' sill, blank included, gives 79.46875.
                                                sngReturnValue = oTopWindow.Height - 2.53125
                                        End Select
                                    ElseIf strR15 = "Outswing" And (CC_IsNewKDoorPanels(oTopWindow) = True Or CC_IsCGImyQ(oTopWindow) = True) Then
                                        ' This table has no Aluminum Low Profile row, so that sill
                                        ' takes the Case Else deduction here. Example: 82 -
                                        ' 2.59375 = 79.40625. An Operation other than Inswing or
                                        ' Outswing leaves 0 and falls back.
                                        Select Case strDoorSill
                                            Case = "ADA-compliant w/ Thermal Break"
                                                sngReturnValue = oTopWindow.Height - 2.21875
                                            Case = "ADA-compliant w/o Thermal Break"
                                                sngReturnValue = oTopWindow.Height - 1.96875
                                            Case Else
                                                sngReturnValue = oTopWindow.Height - 2.59375
                                        End Select
                                    End If
                                End If
                            Case = "Swinging Door Transom"
                                Dim strProfile As String = ""
                                If oTopWindow.QuestionGroups("Unit") IsNot Nothing Then
                                    If oTopWindow.QuestionGroups("Unit").Questions("Profile") IsNot Nothing Then
                                        If oTopWindow.QuestionGroups("Unit").Questions("Profile").Visible Then
                                            strProfile = oTopWindow.QuestionGroups("Unit").Questions("Profile").CurrentStringValue.ToString
                                        End If
                                    End If
                                End If
                                ' The height list differs from the width list: UDH134B and DH134B
                                ' are split out into their own 2.1875 branch below. Only UDH134
                                ' and DH134 stay here with the 1.625 deduction.
                                If strProfile = "URDHSS" And strR24 = "Extruded" Or strProfile = "UDH134" _
                                Or strProfile = "DH134" Then
                                    ' Example: an 80 transom with profile UDH134 gives 80 - 1.625
                                    ' = 78.375.
                                    sngReturnValue = oTopWindow.Height - 1.625
                                ElseIf strProfile = "URDHSS" And strR24 = "Wood" Then
                                    sngReturnValue = oTopWindow.Height - 1.5
                                ElseIf strProfile = "UDH134B" Or strProfile = "DH134B" Then
                                    sngReturnValue = oTopWindow.Height - 2.1875
                                ElseIf (strProfile = "UMDSS" Or strProfile = "USPSS") _
                                And (strR24 = "Roll Formed" Or strR24 = "Wood") _
                                Or strProfile = "MDSS" Or strProfile = "SPSS" Then
                                    sngReturnValue = oTopWindow.Height - 2.25
                                ElseIf strProfile = "UMDSS" Or strProfile = "URMDSS" _
                                Or strProfile = "USPSS" Or strProfile = "URSPSS" Then
                                    sngReturnValue = oTopWindow.Height - 2.375
                                ElseIf strProfile = "UID134" Or strProfile = "UID214" _
                                Or strProfile = "URID134" Or strProfile = "URID214" Then
                                    ' The swinging transom height keeps all four ID profiles at
                                    ' 1.75. The sliding transom height below keeps only UID134.
                                    sngReturnValue = oTopWindow.Height - 1.75
                                ElseIf strProfile = "UCSS706" Or strProfile = "UCSSPO706" Then
                                    sngReturnValue = oTopWindow.Height - 1.875
                                ElseIf strProfile = "UCSS" Or strProfile = "UCSSPOS" _
                                Or strProfile = "UCSSPOM" Or strProfile = "CSS" _
                                Or strProfile = "CSSPO" Then
                                    sngReturnValue = oTopWindow.Height - 1.9375
                                ElseIf strProfile = "BLSS4" Or strProfile = "BLSS8" _
                                Or strProfile = "134SS" Or strProfile = "134SS-107" Then
                                    sngReturnValue = oTopWindow.Width - 1.5
                                End If
                            Case = "Sliding Door", "SingleSlidingDoor", "DoubleSlidingDoor", "TripleSlidingDoor", "QuadSlidingDoor"
                                ' When the top window is not itself a Shape, the height comes from
                                ' the sub units that GetByType returns for SubUnitTypes.Shape.
                                If IsStileAndRailOverlapProduct(oTopWindow) Then
                                    If oTopWindow.SubUnitType = SubUnitTypes.Shape Then
                                        sngReturnValue = oTopWindow.Height
                                    Else
                                        For Each shaped As AWindow In oTopWindow.SubUnits.GetByType(SubUnitTypes.Shape)
                                            '// Check that the active door is whats being used to calculate the OSM
                                            If oTopWindow.SubUnitType = SubUnitTypes.Shape Then
                                                sngReturnValue = shaped.Height
                                            End If
                                        Next
                                    End If
                                    ' The Viewport model adds 0.03125 only on the overlap path,
                                    ' after the shape height is taken. Example: 80 becomes
                                    ' 80.03125.
                                    If strR18 = "Viewport" Then
                                        sngReturnValue = sngReturnValue + 0.03125
                                    End If
                                Else
                                    ' Wide Stiles with Extruded must be tested before Wide Stiles
                                    ' alone, otherwise extruded wide-stile units would get
                                    ' 11.1875.
                                    If strR22 = "Wide Stiles" And strR24 = "Extruded" Then
                                        sngReturnValue = sngHeight + 11.21875
                                    ElseIf strR22 = "Wide Stiles" Then
                                        sngReturnValue = sngHeight + 11.1875
                                    ElseIf strR24 = "Extruded" Then
                                        ' Example: an 80 non-wide Extruded sliding door gives
                                        ' 84.6875, and any other material gives 84.65625.
                                        sngReturnValue = sngHeight + 4.6875
                                    Else
                                        sngReturnValue = sngHeight + 4.65625
                                    End If
                                End If
                            Case = "Sliding Door Sidelite"
                                If IsStileAndRailOverlapProduct(oTopWindow) Then
                                    If oTopWindow.SubUnitType = SubUnitTypes.Shape Then
                                        sngReturnValue = oTopWindow.Width
                                    Else
                                        For Each shaped As AWindow In oTopWindow.SubUnits.GetByType(SubUnitTypes.Shape)
                                            '// Check that the active door is whats being used to calculate the OSM
                                            If shaped.SubUnitType = SubUnitTypes.Shape Then
                                                sngReturnValue = shaped.Width
                                            End If
                                        Next
                                    End If
                                Else
                                    ' Unlike the sliding door height, the sidelite height has no
                                    ' Extruded-only row, so non-wide Extruded sidelites take
                                    ' 4.65625 like any other material.
                                    If strR22 = "Wide Stiles" And strR24 = "Extruded" Then
                                        sngReturnValue = sngHeight + 11.21875
                                    ElseIf strR22 = "Wide Stiles" Then
                                        sngReturnValue = sngHeight + 11.1875
                                    Else
                                        sngReturnValue = sngHeight + 4.65625
                                    End If
                                End If
                            ' The sliding transom height reads Profile the same guarded way, and
                            ' it is not divided by the number of transom sash.
                            Case = "Sliding Door Transom"
                                Dim strProfile As String = ""
                                If oTopWindow.QuestionGroups("Unit") IsNot Nothing Then
                                    If oTopWindow.QuestionGroups("Unit").Questions("Profile") IsNot Nothing Then
                                        If oTopWindow.QuestionGroups("Unit").Questions("Profile").Visible Then
                                            strProfile = oTopWindow.QuestionGroups("Unit").Questions("Profile").CurrentStringValue.ToString
                                        End If
                                    End If
                                End If
                                If strProfile = "URDHSS" And strR24 = "Extruded" Or strProfile = "UDH134" _
                                Or strProfile = "DH134" Then
                                    sngReturnValue = oTopWindow.Height - 1.625
                                ElseIf strProfile = "URDHSS" And strR24 = "Wood" Then
                                    sngReturnValue = oTopWindow.Height - 1.5
                                ElseIf strProfile = "UDH134B" Or strProfile = "DH134B" Then
                                    sngReturnValue = oTopWindow.Height - 2.1875
                                ElseIf (strProfile = "UMDSS" Or strProfile = "USPSS") _
                                And (strR24 = "Roll Formed" Or strR24 = "Wood") _
                                Or strProfile = "MDSS" Or strProfile = "SPSS" Then
                                    sngReturnValue = oTopWindow.Height - 2.25
                                ElseIf strProfile = "UMDSS" Or strProfile = "URMDSS" _
                                Or strProfile = "USPSS" Or strProfile = "URSPSS" Then
                                    sngReturnValue = oTopWindow.Height - 2.375
                                ElseIf strProfile = "UID134" Then
                                    ' Only UID134 takes 1.75 here. UID214, URID134 and URID214
                                    ' match no rule and fall back to the base height.
                                    sngReturnValue = oTopWindow.Height - 1.75
                                ElseIf strProfile = "UCSS706" Or strProfile = "UCSSPO706" Then
                                    sngReturnValue = oTopWindow.Height - 1.875
                                ElseIf strProfile = "UCSS" Or strProfile = "UCSSPOS" _
                                Or strProfile = "UCSSPOM" Or strProfile = "CSS" _
                                Or strProfile = "CSSPO" Then
                                    sngReturnValue = oTopWindow.Height - 1.9375
                                ElseIf strProfile = "BLSS4" Or strProfile = "BLSS8" _
                                Or strProfile = "134SS" Or strProfile = "134SS-107" Then
                                    sngReturnValue = oTopWindow.Width - 1.5
                                End If
                            Case = "Tilt-Turn"
                                If blnIsHeritage Then
                                    ' Tilt-Turn heights use the same offsets as the widths.
                                    ' Example: a 40 Heritage gives 45.578125, and a 40 Ultra gives
                                    ' 44.9375.
                                    sngReturnValue = sngHeight + 5.578125
                                ElseIf blnIsUltra Then
                                    sngReturnValue = sngHeight + 4.9375
                                End If
                            Case = "Lift and Slide Door", "Multi Slide Door"
                                If oTopWindow.SubUnitName.Contains("Panel") Then
                                    sngReturnValue = oTopWindow.Height
                                Else
                                    For Each win As AWindow In oTopWindow.SubUnits
                                        If win.SubUnitName.Contains("Panel") Then
                                            sngReturnValue = win.Height
                                            Exit For
                                        End If
                                    Next
                                End If

                        End Select
                    Case = "Advantage Series"
                        ' Example: a 60 high Advantage unit gives 58.25, whatever the product or
                        ' sub units.
                        sngReturnValue = oTopWindow.Height - 1.75
                    Case = "Vivante Windows and Doors"
                        Select Case strProduct
                            Case = "Casement", "French Casement"
                                Dim sngSashRailWidth As Single = 3.953125
                                ' Vivante casement height adds the same 3.953125 per rail that the
                                ' width adds per stile. The French casement extra is applied only
                                ' to width. Example: 30 + 7.90625 - 1 = 36.90625.
                                sngReturnValue = sngHeight + sngSashRailWidth * 2 - 1
                            Case = "Exterior Swinging Door"
                                ' The door height adds different top and bottom rails, where the
                                ' door width adds the same 4 stile on each side.
                                Dim sngTopRailWidth As Single = 4
                                Dim sngBottomRailWidth As Single = 6
                                ' Example: an 80 Vivante door sub unit gives 80 + 4 + 6 - 1 = 89.
                                sngReturnValue = sngHeight + sngTopRailWidth + sngBottomRailWidth - 1
                        End Select
                    Case = "VistaLuxe Collection"
                        Select Case strProduct
                            Case = "Casement", "Awnings"
                                ' Example: a 40 VistaLuxe casement or awning gives 40 + 2.1875 =
                                ' 42.1875.
                                sngReturnValue = sngHeight + 2.1875
                            Case = "Direct Set"
                                ' The Direct Set product deducts the floor sill offset returned by
                                ' ReturnFloorSillOffset from the full top window height.
                                sngReturnValue = oTopWindow.Height - sillOffset
                            Case = "Swinging Door Transom", "Exterior Swinging Door"
                                If strR21 <> "Direct Set" Then
                                    If oTopWindow.SubUnitName.Contains("Slab") Then
                                        sngReturnValue = oTopWindow.Height
                                    Else
                                        For Each win As AWindow In oTopWindow.SubUnits
                                            If win.SubUnitName.Contains("Slab") Then
                                                sngReturnValue = win.Height
                                                Exit For
                                            End If
                                        Next
                                    End If
                                Else
                                    sngReturnValue = oTopWindow.Height - sillOffset
                                End If
                            ' The folding height takes the Height of the last Shape sub unit whose
                            ' name contains "Slab", in the same order as the width.
                            Case = "Folding Door", "Folding Window"
                                If oTopWindow.SubUnitName.Contains("Slab") Then
                                    sngReturnValue = oTopWindow.Height
                                Else
                                    For Each compo As AWindow In oTopWindow.SubUnits.GetByType(SubUnitTypes.Shape)
                                        If compo.SubUnitName.Contains("Slab") Then sngReturnValue = compo.Height
                                    Next
                                End If
                            Case = "Sliding Door", "SingleSlidingDoor", "DoubleSlidingDoor", "TripleSlidingDoor", "QuadSlidingDoor"
                                If IsStileAndRailOverlapProduct(oTopWindow) Then
                                    If oTopWindow.SubUnitType = SubUnitTypes.Shape Then
                                        sngReturnValue = oTopWindow.Height
                                    Else
                                        For Each shaped As AWindow In oTopWindow.SubUnits.GetByType(SubUnitTypes.Shape)
                                            If oTopWindow.SubUnitType = SubUnitTypes.Shape Then
                                                sngReturnValue = shaped.Height
                                            End If
                                        Next
                                    End If
                                Else
                                    ' The VistaLuxe sliding door height repeats the Heritage
                                    ' table. The extruded wide-stile test must come before the
                                    ' plain Wide Stiles test for the same reason.
                                    If strR22 = "Wide Stiles" And strR24 = "Extruded" Then
                                        sngReturnValue = sngHeight + 11.21875
                                    ElseIf strR22 = "Wide Stiles" Then
                                        sngReturnValue = sngHeight + 11.1875
                                    ElseIf strR24 = "Extruded" Then
                                        sngReturnValue = sngHeight + 4.6875
                                    Else
                                        sngReturnValue = sngHeight + 4.65625
                                    End If
                                End If
                            Case = "Sliding Door Sidelite"
                                If IsStileAndRailOverlapProduct(oTopWindow) Then
                                    If oTopWindow.SubUnitType = SubUnitTypes.Shape Then
                                        sngReturnValue = oTopWindow.Width
                                    Else
                                        For Each shaped As AWindow In oTopWindow.SubUnits.GetByType(SubUnitTypes.Shape)
                                            If shaped.SubUnitType = SubUnitTypes.Shape Then
                                                sngReturnValue = shaped.Width
                                            End If
                                        Next
                                    End If
                                ElseIf strR22 = "Wide Stiles" And strR24 = "Extruded" Then
                                    sngReturnValue = sngHeight + 11.21875
                                ElseIf strR22 = "Wide Stiles" Then
                                    sngReturnValue = sngHeight + 11.1875
                                Else
                                    sngReturnValue = sngHeight + 4.65625
                                End If
                            Case = "Sliding Door Transom"
                                ' The VistaLuxe sliding transom height is a plain offset. It is
                                ' not divided by the number of sash, unlike the width.
                                sngReturnValue = sngHeight + 5.25
                            ' The panel height follows the width rule: the top window itself, or
                            ' else the first sub unit whose name contains "Panel".
                            Case = "Lift and Slide Door", "Multi Slide Door"
                                If oTopWindow.SubUnitName.Contains("Panel") Then
                                    sngReturnValue = oTopWindow.Height
                                Else
                                    For Each win As AWindow In oTopWindow.SubUnits
                                        If win.SubUnitName.Contains("Panel") Then
                                            sngReturnValue = win.Height
                                            Exit For
                                        End If
                                    Next
                                End If
                        End Select
                End Select
                ' With no matching rule, return the unadjusted base height.
                If sngReturnValue = 0 Then Return sngHeight
        End Select

        ' Reached by the left and right sash lookups, by every lookup whose rule produced a
        ' non-zero value, and by unknown lookups, which return 0.
        Return sngReturnValue
    End Function

#End Region

End Class
