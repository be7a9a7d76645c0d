' Decides whether a window's clear opening is large enough for egress. It takes the overall width
' and height in inches, or the size of a glass sub-assembly, and subtracts deductions that depend
' on the configuration answers and the series name. The first branch chooses by window style, then
' by series, product line, hardware, screen and sometimes width, and that branch sets a clear
' width and height. The final checks require at least 20 inches of width, 24 inches of height and
' 5.7 square feet of area. A configuration that no branch sets keeps both sizes at 0 and returns
' False.
Option Strict Off
Option Explicit On
Imports WeltaRia.VSAPKLibrary
Imports System.Web.UI

Partial Public Class CSSharedFunctions
    Inherits VSAPKLibrary

    ''' <summary>
    ''' Returns True when the clear opening computed for oWindow meets the width, height and area
    ''' minimums together. The answers come from GetQuestionCurrentBackEndValue and the window style
    ''' from the CC_ predicates. Inside the unit-type gate, the first ElseIf whose style test
    ''' matches is the only one that runs.
    ''' </summary>
    Private Shared Function DetermineMilenixEgress(ByVal oWindow As AWindow) As Boolean
        ' Result flag, set by the threshold checks at the end of the method and returned.
        Dim bEgressQualifies As Boolean = False
        ' All three minimums must be met. They are held as Single like the computed sizes, so the
        ' comparisons below mix no types.
        Dim iMilenixMinClearOpeningWidth As Single
        Dim iMilenixMinClearOpeningHeight As Single
        Dim iMilenixMinClearOpeningArea As Single
        iMilenixMinClearOpeningWidth = 20 'inches
        iMilenixMinClearOpeningHeight = 24 'inches
        iMilenixMinClearOpeningArea = 5.7 'sq-ft
        
        Dim iClearOpeningWidth As Single
        Dim iClearOpeningHeight As Single
        Dim iClearOpeningArea As Single
        ' Both sizes start at 0. Any path that never assigns one of them fails the 20-inch width
        ' check or the 24-inch height check, so unmatched answers give False without a separate
        ' error path.
        iClearOpeningWidth = 0
        iClearOpeningHeight = 0
        iClearOpeningArea = 0

        ' These four answers are read for every window because several style branches share them.
        ' The style-specific answers are fetched later, only inside the branches that use them.
        ' The Unit/Model answer acts as the product line in the comparisons below, for example
        ' "Crank Out", "Push Out", "Traditional" or a value containing "Glastra/Wood".
        Dim sDivisionProductLineCapacity As String = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Model", True)
        Dim sActualWindowType As String = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Unit Type", True)
        Dim sVintage As String = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Vintage", True)
        Dim sPerformance As String = GetQuestionCurrentBackEndValue(oWindow, "Performance", "Performance", True)
        ' These locals are assigned only inside the style branches that read them, so each is
        ' empty outside its own branch.
        Dim sCrankDirection As String
        Dim sScreenType As String
        Dim sEgressHardware As String
        Dim sWindowHardware As String
        Dim sTiltTurnType As String


             
        ' Only these three unit types are evaluated. Any other Unit Type answer skips every
        ' branch, and the sizes stay 0, so the result is False.
        If (sActualWindowType = "Complete Unit" Or sActualWindowType = "Mull Kit" Or sActualWindowType = "Parts Only") Then

            ' The style tests are tried in order and the first match wins. Most of them also
            ' require a rectangular shape, so a non-rectangular casement falls through to the
            ' later tests and usually ends with sizes of 0.
            If CC_IsCasement(oWindow) And oWindow.Shape = WindowTypes.Rectangular Then

                ' The hinging, screen and egress hardware answers are read before the hinging
                ' check, but only the branch below that check uses them.
                sCrankDirection = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Hinging", True)
                sScreenType = GetQuestionCurrentBackEndValue(oWindow, "Hardware-Accessories", "Screen", True)
                sEgressHardware = GetQuestionCurrentBackEndValue(oWindow, "Hardware-Accessories", "Egress Hardware", True)

                ' A hinging answer of exactly "S" skips the whole casement calculation, which
                ' leaves the sizes at 0 and gives False.
                If (sCrankDirection <> "S") Then
                    sWindowHardware = GetQuestionCurrentBackEndValue(oWindow, "Hardware-Accessories", "Window Hardware", True)
                    ' Series are matched by substring with Contains, so the order of these ElseIf
                    ' tests decides the result when a series name contains more than one keyword.
                    ' A name containing both "Ultra" and "Heritage" takes the Ultra deductions.
                    If oWindow.SeriesName.Contains("Ultra") Then
                        ' Inside Ultra, the product line chooses the deduction table. A product
                        ' line not listed leaves both sizes at 0.
                        If sDivisionProductLineCapacity = "Crank Out" Then
                            If sWindowHardware = "Standard" Or sWindowHardware = "Standard Ashlar Handle" Then
                                If (sScreenType = "Retractable Screen" Or sScreenType = "Retractable Screen Prep") Then
                                    ' Widths up to and including 30 inches take the smaller
                                    ' deduction, and anything wider takes 2 inches more. For
                                    ' example, width 30 with a retractable screen gives 30 -
                                    ' 9.46875 = 20.53125, which passes the width test. Width 30.5
                                    ' gives 30.5 - 11.46875 = 19.03125, which fails.
                                    If (oWindow.Width <= 30) Then
                                        iClearOpeningWidth = oWindow.Width - 9.46875
                                    Else
                                        iClearOpeningWidth = oWindow.Width - 11.46875
                                    End If
                                    iClearOpeningHeight = oWindow.Height - 7.4375
                                Else
                                    ' Any screen answer other than the two retractable ones uses
                                    ' these smaller deductions. An Ultra Crank Out with Standard
                                    ' hardware, width 30 and height 40 gives 21.75 by 34.65625.
                                    If (oWindow.Width <= 30) Then
                                        iClearOpeningWidth = oWindow.Width - 8.25
                                    Else
                                        iClearOpeningWidth = oWindow.Width - 10.25
                                    End If
                                    iClearOpeningHeight = oWindow.Height - 5.34375
                                End If

                            ElseIf (sWindowHardware = "Single Arm w/ Euro Hinges" Or sWindowHardware = "Ashlar Handle Single Arm w/ Euro Hinges") Then

                                ' The euro-hinge hardware has no width threshold here. The width
                                ' and height deductions depend only on whether the screen is
                                ' retractable.
                                If (sScreenType = "Retractable Screen" Or sScreenType = "Retractable Screen Prep") Then
                                    iClearOpeningWidth = oWindow.Width - 6.25
                                    iClearOpeningHeight = oWindow.Height - 7.4375
                                Else
                                    iClearOpeningWidth = oWindow.Width - 4.5
                                    iClearOpeningHeight = oWindow.Height - 5.34375
                                End If

                            End If 'sWindowHardware

                        ElseIf sDivisionProductLineCapacity = "XL Crank Out" Then
                            ' XL Crank Out ignores the window hardware answer and the 30-inch
                            ' width threshold. Only the screen type changes the deductions.
                            If (sScreenType = "Retractable Screen" Or sScreenType = "Retractable Screen Prep") Then
                                iClearOpeningWidth = oWindow.Width - 12.34375
                                iClearOpeningHeight = oWindow.Height - 7.6875
                            Else
                                iClearOpeningWidth = oWindow.Width - 11.125
                                iClearOpeningHeight = oWindow.Height - 5.71875
                            End If

                        ElseIf sDivisionProductLineCapacity = "Push Out" Then


                            ' For Push Out the screen answer is matched exactly. "No Screen - No
                            ' Prep" and the swinging screens produce the same deductions, and the
                            ' retractable screens deduct more height (6.8125 instead of 4). Any
                            ' other screen answer leaves the sizes at 0.
                            If (sScreenType = "No Screen - No Prep") Then


                                ' Only the four lock hardware answers are handled. Hardware
                                ' without "w/ Euro Hinges" uses the 30-inch width threshold, and
                                ' the euro-hinge versions use one fixed width deduction.
                                If (sWindowHardware = "Single Point Lock" Or sWindowHardware = "Multi-Point Lock") Then

                                    If (oWindow.Width <= 30) Then
                                        iClearOpeningWidth = oWindow.Width - 8.75
                                    Else
                                        iClearOpeningWidth = oWindow.Width - 10.25
                                    End If
                                    iClearOpeningHeight = oWindow.Height - 4
                                ElseIf (sWindowHardware = "Single Point Lock w/ Euro Hinges" Or sWindowHardware = "Multi-Point Lock w/ Euro Hinges") Then
                                    iClearOpeningWidth = oWindow.Width - 4.28125
                                    iClearOpeningHeight = oWindow.Height - 4
                                End If


                            ElseIf (sScreenType = "Swinging Screen" Or sScreenType = "Swinging Screen Prep") Then
                                If (sWindowHardware = "Single Point Lock" Or sWindowHardware = "Multi-Point Lock") Then

                                    If (oWindow.Width <= 30) Then
                                        iClearOpeningWidth = oWindow.Width - 8.75
                                    Else
                                        iClearOpeningWidth = oWindow.Width - 10.25
                                    End If
                                    iClearOpeningHeight = oWindow.Height - 4
                                ElseIf (sWindowHardware = "Single Point Lock w/ Euro Hinges" Or sWindowHardware = "Multi-Point Lock w/ Euro Hinges") Then
                                    iClearOpeningWidth = oWindow.Width - 4.28125
                                    iClearOpeningHeight = oWindow.Height - 4
                                End If

                            ElseIf (sScreenType = "Retractable Screen" Or sScreenType = "Retractable Screen Prep") Then
                                If (sWindowHardware = "Single Point Lock" Or sWindowHardware = "Multi-Point Lock") Then

                                    If (oWindow.Width <= 30) Then
                                        iClearOpeningWidth = oWindow.Width - 9.40625
                                    Else
                                        iClearOpeningWidth = oWindow.Width - 10.90625
                                    End If
                                    iClearOpeningHeight = oWindow.Height - 6.8125
                                ElseIf (sWindowHardware = "Single Point Lock w/ Euro Hinges" Or sWindowHardware = "Multi-Point Lock w/ Euro Hinges") Then
                                    iClearOpeningWidth = oWindow.Width - 4.9375
                                    iClearOpeningHeight = oWindow.Height - 6.8125
                                End If

                            End If 'screen
                        ElseIf sDivisionProductLineCapacity = "EP Push Out" Then
                            ' EP Push Out follows the same screen and hardware structure as Ultra
                            ' Push Out, but each width deduction is half an inch larger (for
                            ' example 9.25 instead of 8.75).
                            If (sScreenType = "No Screen - No Prep") Then
                                If (sWindowHardware = "Single Point Lock" Or sWindowHardware = "Multi-Point Lock") Then
                                    If (oWindow.Width <= 30) Then
                                        iClearOpeningWidth = oWindow.Width - 9.25
                                    Else
                                        iClearOpeningWidth = oWindow.Width - 10.75
                                    End If
                                    iClearOpeningHeight = oWindow.Height - 4
                                ElseIf (sWindowHardware = "Single Point Lock w/ Euro Hinges" Or sWindowHardware = "Multi-Point Lock w/ Euro Hinges") Then
                                    iClearOpeningWidth = oWindow.Width - 4.8125
                                    iClearOpeningHeight = oWindow.Height - 4
                                End If

                            ElseIf (sScreenType = "Swinging Screen" Or sScreenType = "Swinging Screen Prep") Then
                                If (sWindowHardware = "Single Point Lock" Or sWindowHardware = "Multi-Point Lock") Then
                                    If (oWindow.Width <= 30) Then
                                        iClearOpeningWidth = oWindow.Width - 9.25
                                    Else
                                        iClearOpeningWidth = oWindow.Width - 10.75
                                    End If
                                    iClearOpeningHeight = oWindow.Height - 4
                                ElseIf (sWindowHardware = "Single Point Lock w/ Euro Hinges" Or sWindowHardware = "Multi-Point Lock w/ Euro Hinges") Then
                                    iClearOpeningWidth = oWindow.Width - 4.8125
                                    iClearOpeningHeight = oWindow.Height - 4
                                End If

                            ElseIf (sScreenType = "Retractable Screen" Or sScreenType = "Retractable Screen Prep") Then
                                If (sWindowHardware = "Single Point Lock" Or sWindowHardware = "Multi-Point Lock") Then

                                    If (oWindow.Width <= 30) Then
                                        iClearOpeningWidth = oWindow.Width - 9.90625
                                    Else
                                        iClearOpeningWidth = oWindow.Width - 11.40625
                                    End If
                                    iClearOpeningHeight = oWindow.Height - 6.8125
                                ElseIf (sWindowHardware = "Single Point Lock w/ Euro Hinges" Or sWindowHardware = "Multi-Point Lock w/ Euro Hinges") Then
                                    iClearOpeningWidth = oWindow.Width - 5.4375
                                    iClearOpeningHeight = oWindow.Height - 6.8125
                                End If

                            End If
                        ElseIf sDivisionProductLineCapacity = "EP Crank Out" Then

                            ' EP Crank Out mirrors Ultra Crank Out, with larger width deductions
                            ' and the same height deductions of 7.4375 for retractable screens and
                            ' 5.34375 otherwise.
                            If (sWindowHardware = "Standard" Or sWindowHardware = "Standard Ashlar Handle") Then

                                If (sScreenType = "Retractable Screen" Or sScreenType = "Retractable Screen Prep") Then

                                    If (oWindow.Width <= 30) Then
                                        iClearOpeningWidth = oWindow.Width - 10.28125
                                    Else
                                        iClearOpeningWidth = oWindow.Width - 12.28125
                                    End If
                                    iClearOpeningHeight = oWindow.Height - 7.4375
                                Else
                                    If (oWindow.Width <= 30) Then
                                        iClearOpeningWidth = oWindow.Width - 9.0625
                                    Else
                                        iClearOpeningWidth = oWindow.Width - 11.0625
                                    End If
                                    iClearOpeningHeight = oWindow.Height - 5.34375
                                End If

                            ElseIf (sWindowHardware = "Single Arm w/ Euro Hinges" Or sWindowHardware = "Ashlar Handle Single Arm w/ Euro Hinges") Then

                                If (sScreenType = "Retractable Screen" Or sScreenType = "Retractable Screen Prep") Then
                                    iClearOpeningWidth = oWindow.Width - 6.875
                                    iClearOpeningHeight = oWindow.Height - 7.4375
                                Else
                                    iClearOpeningWidth = oWindow.Width - 5.34375
                                    iClearOpeningHeight = oWindow.Height - 5.34375
                                End If

                            End If 'sWindowHardware

                        End If 'prod line

                    ElseIf oWindow.SeriesName.Contains("Heritage") Or oWindow.SeriesName.Contains("Classic") Then
                        ' Heritage and Classic share one table. Their Crank Out branch reads no
                        ' screen answer, so the screen does not change the casement opening here.
                        If sDivisionProductLineCapacity = "Crank Out" Then

                            If (sWindowHardware = "Standard" Or sWindowHardware = "Standard Ashlar Handle") Then
                                If (oWindow.Width <= 30) Then
                                    iClearOpeningWidth = oWindow.Width - 8.4375
                                Else
                                    iClearOpeningWidth = oWindow.Width - 10.4375
                                End If
                                iClearOpeningHeight = oWindow.Height - 4.78125

                            ElseIf (sWindowHardware = "Single Arm w/ Euro Hinges" Or sWindowHardware = "Ashlar Handle Single Arm w/ Euro Hinges") Then
                                iClearOpeningWidth = oWindow.Width - 5.25
                                iClearOpeningHeight = oWindow.Height - 4.78125
                            End If ' Hardware
                        ElseIf sDivisionProductLineCapacity = "Push Out" Then
                            ' Heritage/Classic Push Out uses the same screen and hardware
                            ' structure as Ultra Push Out. The height deductions are 3.625 without
                            ' a retractable screen and 6.4375 with one.
                            If (sScreenType = "No Screen - No Prep") Then
                                If (sWindowHardware = "Single Point Lock" Or sWindowHardware = "Multi-Point Lock") Then

                                    If (oWindow.Width <= 30) Then
                                        iClearOpeningWidth = oWindow.Width - 8.625
                                    Else
                                        iClearOpeningWidth = oWindow.Width - 10.125
                                    End If
                                    iClearOpeningHeight = oWindow.Height - 3.625
                                ElseIf (sWindowHardware = "Single Point Lock w/ Euro Hinges" Or sWindowHardware = "Multi-Point Lock w/ Euro Hinges") Then
                                    iClearOpeningWidth = oWindow.Width - 4.15625
                                    iClearOpeningHeight = oWindow.Height - 3.625
                                End If

                            ElseIf (sScreenType = "Swinging Screen" Or sScreenType = "Swinging Screen Prep") Then
                                If (sWindowHardware = "Single Point Lock" Or sWindowHardware = "Multi-Point Lock") Then
                                    If (oWindow.Width <= 30) Then
                                        iClearOpeningWidth = oWindow.Width - 8.625
                                    Else
                                        iClearOpeningWidth = oWindow.Width - 10.125
                                    End If
                                    iClearOpeningHeight = oWindow.Height - 3.625
                                ElseIf (sWindowHardware = "Single Point Lock w/ Euro Hinges" Or sWindowHardware = "Multi-Point Lock w/ Euro Hinges") Then
                                    iClearOpeningWidth = oWindow.Width - 4.15625
                                    iClearOpeningHeight = oWindow.Height - 3.625
                                End If

                            ElseIf (sScreenType = "Retractable Screen" Or sScreenType = "Retractable Screen Prep") Then
                                If (sWindowHardware = "Single Point Lock" Or sWindowHardware = "Multi-Point Lock") Then
                                    If (oWindow.Width <= 30) Then
                                        iClearOpeningWidth = oWindow.Width - 9.34375
                                    Else
                                        iClearOpeningWidth = oWindow.Width - 10.84375
                                    End If
                                    iClearOpeningHeight = oWindow.Height - 6.4375
                                ElseIf (sWindowHardware = "Single Point Lock w/ Euro Hinges" Or sWindowHardware = "Multi-Point Lock w/ Euro Hinges") Then
                                    iClearOpeningWidth = oWindow.Width - 4.875
                                    iClearOpeningHeight = oWindow.Height - 6.4375
                                End If

                            End If 'screen
                        End If 'prod line
                    ElseIf oWindow.SeriesName.Contains("Vivante") Then

                        ' Vivante uses fixed deductions for every product line, hardware and
                        ' screen answer.
                        iClearOpeningWidth = oWindow.Width - 7.1875
                        iClearOpeningHeight = oWindow.Height - 6


                    ElseIf oWindow.SeriesName.Contains("VistaLuxe") Then

                        If sDivisionProductLineCapacity = "Crank Out" Then
                            ' VistaLuxe is sized only for the Crank Out product line with a
                            ' hardware answer other than "Evo". Any other combination leaves the
                            ' sizes at 0.
                            If sWindowHardware <> "Evo" Then
                                If (oWindow.Width <= 30) Then
                                    iClearOpeningWidth = oWindow.Width - 7.78125
                                    iClearOpeningHeight = oWindow.Height - 3.90625
                                Else
                                    iClearOpeningWidth = oWindow.Width - 9.65625
                                    iClearOpeningHeight = oWindow.Height - 3.90625
                                End If

                            End If
                        End If

                    ElseIf oWindow.SeriesName.Contains("Latitude") Then
                        ' Latitude changes only the width deduction, by the egress hardware
                        ' answer. "Yes" takes 6.84375 off the width instead of 11.21875, so a
                        ' 30-inch unit gives 23.15625 rather than 18.78125.
                        If sEgressHardware <> "Yes" Then
                            iClearOpeningWidth = oWindow.Width - 11.21875
                            iClearOpeningHeight = oWindow.Height - 4.609375
                        Else
                            iClearOpeningWidth = oWindow.Width - 6.84375
                            iClearOpeningHeight = oWindow.Height - 4.609375
                        End If



                    ElseIf oWindow.SeriesName.Contains("Windquest") Then

                        ' Because the unit-type gate admits only three types, this test chooses
                        ' between Complete Unit, or any unit whose Vintage is "Truth Hardware",
                        ' and the remaining Mull Kit and Parts Only units, which take larger
                        ' deductions.
                        If (sActualWindowType = "Complete Unit" Or sVintage = "Truth Hardware") Then
                            If sEgressHardware <> "Yes" Then
                                iClearOpeningWidth = oWindow.Width - 11.21875
                                iClearOpeningHeight = oWindow.Height - 4.609375
                            Else
                                iClearOpeningWidth = oWindow.Width - 6.84375
                                iClearOpeningHeight = oWindow.Height - 4.609375
                            End If
                        Else
                            If sEgressHardware <> "Yes" Then
                                iClearOpeningWidth = oWindow.Width - 11.921875
                                iClearOpeningHeight = oWindow.Height - 4.953125
                            Else
                                iClearOpeningWidth = oWindow.Width - 7.53125
                                iClearOpeningHeight = oWindow.Height - 4.953125
                            End If
                        End If
                    ElseIf oWindow.SeriesName.Contains("Forgent") Then
                        'Forgent

                        If sEgressHardware <> "Yes" Then
                            ' Forgent chooses its deductions by the egress hardware answer and by
                            ' whether the product line contains "Glastra/Wood". The egress
                            ' hardware changes only the width deduction, and the Glastra/Wood test
                            ' changes both.
                            If sDivisionProductLineCapacity.Contains("Glastra/Wood") Then
                                iClearOpeningWidth = oWindow.Width - 10.3125
                                iClearOpeningHeight = oWindow.Height - 4.96875
                            else
                                iClearOpeningWidth = oWindow.Width - 10.59375
                                iClearOpeningHeight = oWindow.Height - 5.21875
                            End If

                        Else
                            If sDivisionProductLineCapacity.Contains("Glastra/Wood") Then
                                iClearOpeningWidth = oWindow.Width - 5.9375
                                iClearOpeningHeight = oWindow.Height - 4.96875
                            else
                                iClearOpeningWidth = oWindow.Width - 6.21875
                                iClearOpeningHeight = oWindow.Height - 5.21875
                            End If

                        End If

                    End If ' Series

                End If


            ElseIf CC_IsAwning(oWindow) And bEgressQualifies Then

                sCrankDirection = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Hinging", True)
                sEgressHardware = GetQuestionCurrentBackEndValue(oWindow, "Hardware-Accessories", "Egress Hardware", True)

                If (sCrankDirection <> "S") Then
                    sWindowHardware = GetQuestionCurrentBackEndValue(oWindow, "Hardware-Accessories", "Window Hardware", True)

                    If oWindow.SeriesName.Contains("Ultra") Then

                        If sWindowHardware = "Standard" Or sWindowHardware = "Standard Ashlar Handle" Then
                            If sPerformance = "Standard Performance" Then

                                iClearOpeningWidth = oWindow.Width - 3.75
                                iClearOpeningHeight = oWindow.Height - 5.375

                            Else
                                iClearOpeningWidth = oWindow.Width - 3.75
                                iClearOpeningHeight = oWindow.Height - 5.375
                            End If

                        End If ' hardware

                    ElseIf oWindow.SeriesName.Contains("Latitude") Then

                        If sEgressHardware <> "Yes" Then
                            iClearOpeningWidth = oWindow.Width - 4.609375
                            iClearOpeningHeight = oWindow.Height - oWindow.Height

                        Else
                            iClearOpeningWidth = oWindow.Width - 4.609375
                            iClearOpeningHeight = oWindow.Height - oWindow.Height
                        End If
                    ElseIf oWindow.SeriesName.Contains("Windquest") Then

                        If (sActualWindowType = "Complete Unit" Or sVintage = "Truth Hardware") Then
                            If sEgressHardware <> "Yes" Then
                                iClearOpeningWidth = oWindow.Width - 4.609375
                                iClearOpeningHeight = oWindow.Height - oWindow.Height
                            Else
                                iClearOpeningWidth = oWindow.Width - 4.609375
                                iClearOpeningHeight = oWindow.Height - oWindow.Height
                            End If
                        Else
                            If sEgressHardware <> "Yes" Then
                                iClearOpeningWidth = oWindow.Width - 4.953125
                                iClearOpeningHeight = oWindow.Height - oWindow.Height
                            Else
                                iClearOpeningWidth = oWindow.Width - 4.953125
                                iClearOpeningHeight = oWindow.Height - oWindow.Height
                            End If
                        End If
                        ElseIf oWindow.SeriesName.Contains("Forgent") Then
                        If sEgressHardware <> "Yes" Then
                            If sDivisionProductLineCapacity.Contains("Glastra/Wood") Then
                                iClearOpeningWidth = oWindow.Width - 4.65625
                                iClearOpeningHeight = oWindow.Height - oWindow.Height
                            Else
                                iClearOpeningWidth = oWindow.Width - 5.21875
                                iClearOpeningHeight = oWindow.Height - oWindow.Height
                            End If

                        Else
                            If sDivisionProductLineCapacity.Contains("Glastra/Wood") Then
                                iClearOpeningWidth = oWindow.Width - 4.65625
                                iClearOpeningHeight = oWindow.Height - oWindow.Height
                            Else
                                iClearOpeningWidth = oWindow.Width - 5.21875
                                iClearOpeningHeight = oWindow.Height - oWindow.Height
                            End If

                        End If
                    End If 'series

                End If

            ElseIf CC_IsFrenchCasement(oWindow) And oWindow.Shape = WindowTypes.Rectangular Then
                ' French casements read the hinging, hardware and screen answers up front. Most of
                ' their width formulas halve the overall width before subtracting.
                sCrankDirection = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Hinging", True)
                sWindowHardware = GetQuestionCurrentBackEndValue(oWindow, "Hardware-Accessories", "Window Hardware", True)
                sScreenType = GetQuestionCurrentBackEndValue(oWindow, "Hardware-Accessories", "Screen", True)

                ' Unlike the single casement, this branch skips the calculation for a hinging
                ' answer of "SS".
                If (sCrankDirection <> "SS") Then

                    If oWindow.SeriesName.Contains("Ultra") Then

                        If sDivisionProductLineCapacity = "Crank Out" Then

                            If (sWindowHardware = "Standard" Or sWindowHardware = "Standard Ashlar Handle") Then

                                If sScreenType = "Retractable Screen" Or sScreenType = "Retractable Screen Prep" Then
                                    ' The width is halved before the deduction. A 60-inch Ultra
                                    ' Crank Out with Standard hardware and a retractable screen
                                    ' gives 30 - 8.65625 = 21.34375.
                                    iClearOpeningWidth = oWindow.Width / 2 - 8.65625
                                    iClearOpeningHeight = oWindow.Height - 5.34375
                                Else
                                    iClearOpeningWidth = oWindow.Width / 2 - 7.59375
                                    iClearOpeningHeight = oWindow.Height - 5.34375

                                End If

                            ElseIf sWindowHardware = "Single Arm w/ Euro Hinges" Or sWindowHardware = "Ashlar Handle Single Arm w/ Euro Hinges" Then
                                If sScreenType = "Retractable Screen" Or sScreenType = "Retractable Screen Prep" Then
                                    iClearOpeningWidth = oWindow.Width / 2 - 14.8125
                                    iClearOpeningHeight = oWindow.Height - 5.34375
                                Else
                                    iClearOpeningWidth = oWindow.Width / 2 - 8.65625
                                    iClearOpeningHeight = oWindow.Height - 5.34375

                                End If

                            End If 'hardware

                        ElseIf sDivisionProductLineCapacity = "Push Out" Then


                            ' For Ultra French Push Out only "Multi-Point Lock" is sized. The
                            ' width deduction is the same for every listed screen, and only the
                            ' retractable screens deduct more height.
                            If sWindowHardware = "Multi-Point Lock" Then

                                If (sScreenType = "No Screen - No Prep") Then
                                    iClearOpeningWidth = oWindow.Width / 2 - 8.03125
                                    iClearOpeningHeight = oWindow.Height - 4
                                ElseIf sScreenType = "Retractable Screen" Or sScreenType = "Retractable Screen Prep" Then
                                    iClearOpeningWidth = oWindow.Width / 2 - 8.03125
                                    iClearOpeningHeight = oWindow.Height - 6.8125
                                ElseIf (sScreenType = "Swinging Screen" Or sScreenType = "Swinging Screen Prep") Then
                                    iClearOpeningWidth = oWindow.Width / 2 - 8.03125
                                    iClearOpeningHeight = oWindow.Height - 4
                                End If

                            End If 'hardware

                        End If 'prod line
                    ElseIf oWindow.SeriesName.Contains("Heritage") Or oWindow.SeriesName.Contains("Classic") Then
                        If sDivisionProductLineCapacity = "Crank Out" Then

                            If (sWindowHardware = "Standard" Or sWindowHardware = "Standard Ashlar Handle") Then
                                ' Heritage/Classic French Crank Out ignores the screen answer. The
                                ' hardware answer changes only the width deduction.
                                iClearOpeningWidth = oWindow.Width / 2 - 7.5625
                                iClearOpeningHeight = oWindow.Height - 4.625
                            ElseIf (sWindowHardware = "Single Arm w/ Euro Hinges" Or sWindowHardware = "Ashlar Handle Single Arm w/ Euro Hinges") Then
                                iClearOpeningWidth = oWindow.Width / 2 - 4.375
                                iClearOpeningHeight = oWindow.Height - 4.625

                            End If 'hardware
                        ElseIf sDivisionProductLineCapacity = "Push Out" Then


                            ' Only "Multi-Point Lock" is handled. The three screen groups share
                            ' the width deduction 7.96875 and differ only in height.
                            If (sWindowHardware = "Multi-Point Lock") Then

                                If (sScreenType = "No Screen - No Prep") Then
                                    iClearOpeningWidth = oWindow.Width / 2 - 7.96875
                                    iClearOpeningHeight = oWindow.Height - 3.625
                                ElseIf (sScreenType = "Retractable Screen" Or sScreenType = "Retractable Screen Prep") Then
                                    iClearOpeningWidth = oWindow.Width / 2 - 7.96875
                                    iClearOpeningHeight = oWindow.Height - 6.4375
                                ElseIf (sScreenType = "Swinging Screen" Or sScreenType = "Swinging Screen Prep") Then
                                    iClearOpeningWidth = oWindow.Width / 2 - 7.96875
                                    iClearOpeningHeight = oWindow.Height - 3.625
                                End If

                            End If 'hardware

                        End If 'prod line
                    ElseIf oWindow.SeriesName.Contains("Vivante") Then

                        ' Vivante French casements subtract 8.375 from the full unit width without
                        ' halving it, regardless of product line, hardware or screen.
                        iClearOpeningWidth = oWindow.Width - 8.375
                        iClearOpeningHeight = oWindow.Height - 6

                    End If ' Series
                End If
            ElseIf CC_IsInswingCasement(oWindow) And oWindow.Shape = WindowTypes.Rectangular Then

                ' Inswing casements use fixed deductions for every series, with the same "S"
                ' hinging exclusion as the outswing casement.
                sCrankDirection = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Hinging", True)
                If (sCrankDirection <> "S") Then

                    iClearOpeningWidth = oWindow.Width - 5
                    iClearOpeningHeight = oWindow.Height - 3.375

                End If
            ElseIf CC_IsInswingFrenchCasement(oWindow) And oWindow.Shape = WindowTypes.Rectangular Then
                sCrankDirection = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Hinging", True)
                If (sCrankDirection <> "SS") Then

                    ' The inswing French width is half the unit width minus 4.5, so a 50-inch unit
                    ' gives 20.5.
                    iClearOpeningWidth = oWindow.Width / 2 - 4.5
                    iClearOpeningHeight = oWindow.Height - 3.375

                End If


            ElseIf (CC_IsDoubleHung(oWindow) Or CC_IsSingleHung(oWindow)) And oWindow.Shape = WindowTypes.Rectangular Then

                ' These flags come from the Sash Split answer. They are used only by the Latitude
                ' single-hung size checks further down.
                Dim bSashTilt As Boolean = False
                Dim bMedeoTwoOrThree As Boolean = False
                Dim bMedeoTwoOrOne As Boolean = False
                Dim bMedeoTwoOrFour As Boolean = False
                Dim bTwoSash As Boolean = False
                Dim sSashCombo As String
                Dim oSubs As WindowList
                Dim iHeightOne As Single
                Dim iHeightTwo As Single
                Dim iGlassSubHeight As Single

                sSashCombo = ""

                ' Both the dimension and its current answer are tested for Nothing before use.
                ' When either is missing, sSashCombo stays empty and every flag stays False.
                If Not oWindow.Dimensions("Sash Split") Is Nothing Then
                    If Not oWindow.Dimensions("Sash Split").CurrentAnswer Is Nothing Then
                        sSashCombo = oWindow.Dimensions("Sash Split").CurrentAnswer.ToString
                        ' Only the prefix of the answer text is compared. "Cottage" sets
                        ' bMedeoTwoOrFour, "Reverse" sets bMedeoTwoOrOne, and "Custom" sets
                        ' bTwoSash.
                        If sSashCombo.StartsWith("Cottage") Then
                            bMedeoTwoOrFour = True
                        ElseIf sSashCombo.StartsWith("Reverse") Then
                            bMedeoTwoOrOne = True
                        ElseIf sSashCombo.StartsWith("Custom") Then
                            bTwoSash = True
                            ' For a Custom split the first two sub-units are compared, and
                            ' bMedeoTwoOrThree is set when the first is strictly taller. Equal
                            ' heights leave it False.
                            If DirectCast(oWindow.SubUnits, WindowList)(0).Height > DirectCast(oWindow.SubUnits, WindowList)(1).Height Then
                                bMedeoTwoOrThree = True
                            End If
                        End If
                        
                        ' Any of the three recognised prefixes sets bSashTilt. An answer with
                        ' another prefix leaves it False.
                        If bMedeoTwoOrFour Or bMedeoTwoOrOne Or bTwoSash Then
                            bSashTilt = True
                        End If

                    End If
                End If

                ' The glass sub-assemblies supply the sash heights. For hung windows the clear
                ' height is measured from a glass sub-assembly, not from the overall height.
                oSubs = GetGlassSubAssemblies(oWindow)

                iHeightTwo = 0
                iHeightOne = 0
                iGlassSubHeight = 0

                ' With fewer than two glass sub-assemblies both heights stay 0. Every later height
                ' guard then fails, and the window does not qualify.
                If oSubs.Count > 1 Then
                    iHeightOne = oSubs(1).Height
                    iHeightTwo = oSubs(0).Height
                End If


                ' This keeps the smaller of the first two heights, so the shorter sash sets the
                ' opening. For example, heights 30 and 28 give iGlassSubHeight = 28.
                If iHeightOne > iHeightTwo Then
                    iGlassSubHeight = iHeightTwo
                Else
                    iGlassSubHeight = iHeightOne
                End If

                ' Series other than Latitude, Windquest and Forgent are sized by product line. A
                ' product line not listed leaves both sizes at 0.
                If oWindow.SeriesName.Contains("Latitude") = False And oWindow.SeriesName.Contains("Windquest") = False And oWindow.SeriesName.Contains("Forgent") = False Then
                    If (sDivisionProductLineCapacity = "Traditional") Then
                        iClearOpeningWidth = oWindow.Width - 3.25
                        ' Each height deduction is guarded by a "greater than" test, so a glass
                        ' height at or below the deduction leaves the height at 0 instead of
                        ' making it negative.
                        If iGlassSubHeight > 0.5625 Then
                            iClearOpeningHeight = iGlassSubHeight - 0.5625
                        End If
                    ElseIf (sDivisionProductLineCapacity = "Sterling" Or sDivisionProductLineCapacity = "XL Sterling") Then

                        ' The Class 5 Balance answer is fetched with the last argument False,
                        ' unlike the other lookups in this method. "Yes" adds 2 inches to the
                        ' height deduction in both performance branches.
                        sTiltTurnType = GetQuestionCurrentBackEndValue(oWindow, "Hardware-Accessories", "Class 5 Balance", False)
                        ' Standard Performance deducts 1.625 (3.625 with the Class 5 balance). Any
                        ' other performance answer deducts 2.125 (4.125). The width deduction is
                        ' the same in both branches.
                        If (sPerformance = "Standard Performance") Then

                            iClearOpeningWidth = oWindow.Width - 3.53125
                            If sTiltTurnType = "Yes" Then
                                If iGlassSubHeight > 3.625 Then
                                    iClearOpeningHeight = iGlassSubHeight - 3.625
                                End If
                            Else
                                If iGlassSubHeight > 1.625 Then
                                    iClearOpeningHeight = iGlassSubHeight - 1.625
                                End If
                            End If

                        Else
                            iClearOpeningWidth = oWindow.Width - 3.53125
                            If sTiltTurnType = "Yes" Then
                                If iGlassSubHeight > 4.125 Then
                                    iClearOpeningHeight = iGlassSubHeight - 4.125
                                End If
                            Else
                                If iGlassSubHeight > 2.125 Then
                                    iClearOpeningHeight = iGlassSubHeight - 2.125
                                End If
                            End If

                        End If

                    ElseIf (sDivisionProductLineCapacity = "Old World Classic") Then
                        iClearOpeningWidth = oWindow.Width - 8
                        If iGlassSubHeight > 0.625 Then
                            iClearOpeningHeight = iGlassSubHeight - 0.625
                        End If
                    ElseIf (sDivisionProductLineCapacity = "Magnum") Then
                        ' For Magnum the performance answer changes only the height deduction. For
                        ' example, a glass height of 30 gives 29.0625 for Standard Performance and
                        ' 28.375 otherwise.
                        If (sPerformance = "Standard Performance") Then
                            iClearOpeningWidth = oWindow.Width - 4.75
                            If iGlassSubHeight > 0.9375 Then
                                iClearOpeningHeight = iGlassSubHeight - 0.9375
                            End If
                        Else
                            iClearOpeningWidth = oWindow.Width - 4.75
                            If iGlassSubHeight > 1.625 Then
                                iClearOpeningHeight = iGlassSubHeight - 1.625
                            End If
                        End If
                      End If
                ElseIf oWindow.SeriesName.Contains("Forgent") Then

                    ' Forgent hung windows also depend on the opening control answer, tested with
                    ' Contains("Yes"), and on the coil count that CustomValue returns for the
                    ' bottom sash.
                    Dim sBalanceType As String = GetQuestionCurrentBackEndValue(oWindow, "Hardware-Accessories", "Window Opening Control Device", True)
                    Dim iBalanceQty As Single = CustomValue("ReturnBalanceCoilCount_BottomSash", Nothing, oWindow)
                    ' The Forgent 2.0 test chooses between two tables. They differ in the width
                    ' deduction, the coil count that triggers the extra height deduction, and the
                    ' height cap.
                    If CC_IsForgent2_0(oWindow) = False Then
                        iClearOpeningWidth = oWindow.Width - 4.5625
                        ' At 67 inches or less the deduction is 1.9375. A taller unit deducts
                        ' 4.3125, and its clear height is then capped when the opening control
                        ' answer contains "Yes".
                        If oWindow.Height <= 67 Then
                            If iGlassSubHeight > 1.9375 Then
                                iClearOpeningHeight = iGlassSubHeight - 1.9375
                                ' The extra 2.375 applies only when the coil count is exactly 4.
                                ' For example, a glass height of 30 gives 28.0625, or 25.6875 with
                                ' "Yes" and four coils.
                                If sBalanceType.Contains("Yes") And iBalanceQty = 4 Then
                                    iClearOpeningHeight = iClearOpeningHeight - 2.375
                                End If
                            End If
                        Else
                            If iGlassSubHeight > 4.3125 Then
                                iClearOpeningHeight = iGlassSubHeight - 4.3125
                                ' This caps the result rather than deducting. A glass height of 32
                                ' on a 70-inch unit gives 27.6875, which becomes 25.625 when the
                                ' control answer contains "Yes".
                                If sBalanceType.Contains("Yes") And iClearOpeningHeight > 25.625 Then
                                    iClearOpeningHeight = 25.625
                                End If
                            End If
                        End If
                    Else
                        iClearOpeningWidth = oWindow.Width - 3.78125
                        If oWindow.Height <= 67 Then
                            If iGlassSubHeight > 1.9375 Then
                                iClearOpeningHeight = iGlassSubHeight - 1.9375
                                ' In the 2.0 table the extra deduction applies at three or more
                                ' coils, not only at exactly four.
                                If sBalanceType.Contains("Yes") And iBalanceQty >= 3 Then
                                    iClearOpeningHeight = iClearOpeningHeight - 2.375
                                End If
                            End If
                        Else
                            If iGlassSubHeight > 4.3125 Then
                                iClearOpeningHeight = iGlassSubHeight - 4.3125
                                ' The 2.0 cap is 26 inches instead of 25.625. It applies under the
                                ' same "Yes" condition and only on the over-67-inch path.
                                If sBalanceType.Contains("Yes") And iClearOpeningHeight > 26 Then
                                    iClearOpeningHeight = 26
                                End If
                            End If
                        End If
                        End If

                ElseIf oWindow.SeriesName.Contains("Latitude") Then

                    ' Latitude hung windows are split by the hung-type predicates and then by the
                    ' product line answer. A combination not listed leaves the sizes at 0.
                    If (CC_IsDoubleHung(oWindow)) Then

                        ' The doubled quote inside each literal is a VB escape for one quote
                        ' character, so the answers compared are the frame sizes ending in an inch
                        ' mark.
                        If (sDivisionProductLineCapacity = "New Construction" Or sDivisionProductLineCapacity = "Replacement : 4 9/16"" Frame") Then

                            If (sPerformance = "Standard Performance") Then
                                iClearOpeningWidth = oWindow.Width - 3.21875
                                If iGlassSubHeight > 1.359375 Then
                                    iClearOpeningHeight = iGlassSubHeight - 1.359375
                                End If
                            Else
                                iClearOpeningWidth = oWindow.Width - 3.25
                                If iGlassSubHeight > 2 Then
                                    iClearOpeningHeight = iGlassSubHeight - 2
                                End If
                            End If

                        ElseIf (sDivisionProductLineCapacity = "Replacement : 3 1/4"" Frame") Then

                            ' For the 3 1/4 inch replacement frame only Standard Performance is
                            ' sized. Other performance answers leave both sizes at 0.
                            If (sPerformance = "Standard Performance") Then
                                iClearOpeningWidth = oWindow.Width - 4.375
                                If iGlassSubHeight > 1.359375 Then
                                    iClearOpeningHeight = iGlassSubHeight - 1.359375
                                End If
                            End If
                        End If

                    ElseIf (CC_IsSingleHung(oWindow)) Then

                        If (sPerformance = "Standard Performance") Then
                            Dim bMascotSizeOne As Boolean = False
                            Dim bMascotSizeTwo As Boolean = False

                            ' Size one is the exact unit 35.5 by 59.5, compared with Single
                            ' equality.
                            bMascotSizeOne = CBool(oWindow.Width = 35.5 And oWindow.Height = 59.5)
                            ' Because And binds tighter than Or, there are three alternatives: a
                            ' tilt split other than Reverse or a taller first Custom sash over
                            ' 66.5 inches; a Reverse split or a taller first Custom sash over 77.5
                            ' inches; or no recognised split with width over 31.5 and height over
                            ' 59.5. Each alternative needs a height above 59.5, so this flag and
                            ' size one are never both True.
                            bMascotSizeTwo = CBool(((bSashTilt = True And bMedeoTwoOrOne = False And bMedeoTwoOrThree = False) And oWindow.Height > 66.5) _
                                     Or ((bMedeoTwoOrOne = True Or (bMedeoTwoOrThree = True)) And oWindow.Height > 77.5) _
                                     Or (bSashTilt = False) And oWindow.Width > 31.5 And oWindow.Height > 59.5)

                            iClearOpeningWidth = oWindow.Width - 5.015625

                            ' The flags choose the height deduction: 1.3125 by default, 2.90625
                            ' for size two and 0.28125 for size one. For example, a 36 by 70 unit
                            ' with no split is size two, so a glass height of 33 gives 30.09375.
                            If bMascotSizeTwo = False And bMascotSizeOne = False Then

                                If iGlassSubHeight > 1.3125 Then
                                    iClearOpeningHeight = iGlassSubHeight - 1.3125
                                End If

                            ElseIf bMascotSizeTwo = True Then

                                If iGlassSubHeight > 2.90625 Then
                                    iClearOpeningHeight = iGlassSubHeight - 2.90625
                                End If

                            ElseIf bMascotSizeOne = True Then

                                If iGlassSubHeight > 0.28125 Then
                                    iClearOpeningHeight = iGlassSubHeight - 0.28125
                                End If

                            End If


                            ' This cap holds whichever deduction was applied, so a Standard
                            ' Performance Latitude single hung never reports more than 31.65625
                            ' inches of height.
                            If iClearOpeningHeight > 31.65625 Then
                                iClearOpeningHeight = 31.65625
                            End If
                           

                        Else
                            ' Non-standard performance uses one width deduction and one height
                            ' deduction, with no size classes and no cap.
                            iClearOpeningWidth = oWindow.Width - 5
                            If iGlassSubHeight > 1.75 Then
                                iClearOpeningHeight = iGlassSubHeight - 1.75
                            End If
                        End If

                    End If

                ElseIf oWindow.SeriesName.Contains("Windquest") Then

                    ' Windquest hung windows share a width deduction of 5 and differ only in the
                    ' height deduction by hung type.
                    If (CC_IsDoubleHung(oWindow)) Then
                        iClearOpeningWidth = oWindow.Width - 5
                        If iGlassSubHeight > 4.515625 Then
                            iClearOpeningHeight = iGlassSubHeight - 4.515625
                        End If
                    ElseIf (CC_IsSingleHung(oWindow)) Then
                        iClearOpeningWidth = oWindow.Width - 5
                        If iGlassSubHeight > 4.28125 Then
                            iClearOpeningHeight = iGlassSubHeight - 4.28125
                        End If
                    End If

                End If

            ElseIf CC_IsForgentSlidingWindow(oWindow) Then
                    ' Forgent sliding windows subtract first and then halve. A 48-inch
                    ' Glastra/Wood unit gives (48 - 10.6875) / 2 = 18.65625, and the other product
                    ' lines give (48 - 8.625) / 2 = 19.6875.
                    If (sDivisionProductLineCapacity.Contains("Glastra/Wood")) Then
                        iClearOpeningWidth = (oWindow.Width - 10.6875) / 2
                        iClearOpeningHeight = oWindow.Height - 5.453125
                    Else
                        iClearOpeningWidth = (oWindow.Width - 8.625) / 2
                        iClearOpeningHeight = oWindow.Height - 5.375
                End If

            ElseIf (CC_IsSingleSliding(oWindow) Or CC_IsDoubleSliding(oWindow)) Then

                ' Single and double sliding windows use half the width minus 2.90625. The
                ' performance answer changes only the height deduction, 3.75 for standard and
                ' 4.1875 otherwise.
                If (sPerformance = "Standard Performance") Then

                    iClearOpeningWidth = oWindow.Width / 2 - 2.90625
                    iClearOpeningHeight = oWindow.Height - 3.75

                Else
                    iClearOpeningWidth = oWindow.Width / 2 - 2.90625
                    iClearOpeningHeight = oWindow.Height - 4.1875


                End If

            ElseIf CC_IsForgentTripleSlidingWindow(oWindow) Then
                ' The width of the first glass sub-assembly is the starting width. When there are
                ' none it stays 0, and a positive result is impossible.
                Dim oGlassSubs As WindowList = GetGlassSubAssemblies(oWindow)
                Dim iGlassSubWidth As Single = 0
                If oGlassSubs.Count >= 1 Then
                    iGlassSubWidth = oGlassSubs(0).Width
                End If
                ' Both sizes are assigned only when the Sash Split answer exists. Otherwise they
                ' stay 0 and the window fails.
                If oWindow.Dimensions("Sash Split") Is Nothing = False Then
                    If (oWindow.Dimensions("Sash Split").CurrentAnswer Is Nothing) = False Then
                        ' A split whose display name contains "1/4" uses the whole glass width
                        ' minus 1.75. Other splits halve the glass width first, so a 40-inch glass
                        ' gives 38.25 or 18.25.
                        If oWindow.Dimensions("Sash Split").CurrentAnswer.DisplayName.Contains("1/4") Then
                            If (sDivisionProductLineCapacity.Contains("Glastra/Wood")) Then
                                iClearOpeningWidth = iGlassSubWidth - 1.75
                                iClearOpeningHeight = oWindow.Height - 5.375
                            Else
                                iClearOpeningWidth = iGlassSubWidth - 1.75
                                iClearOpeningHeight = oWindow.Height - 5.375
                            End If
                        Else
                            If (sDivisionProductLineCapacity.Contains("Glastra/Wood")) Then
                                iClearOpeningWidth = iGlassSubWidth / 2 - 1.75
                                iClearOpeningHeight = oWindow.Height - 5.375
                            Else
                                iClearOpeningWidth = iGlassSubWidth / 2 - 1.75
                                iClearOpeningHeight = oWindow.Height - 5.375
                            End If
                            End If

                    End If
                End If

            ElseIf CC_IsTripleSliding(oWindow) Then
                Dim oGlassSubs As WindowList = GetGlassSubAssemblies(oWindow)
                Dim iGlassSubWidth As Single = 0
                If oGlassSubs.Count >= 1 Then
                    iGlassSubWidth = oGlassSubs(0).Width
                End If

                If (sPerformance = "Standard Performance") Then

                    ' Triple sliding windows add 0.6875 to the first glass width instead of
                    ' subtracting. Performance changes only the height deduction.
                    iClearOpeningWidth = iGlassSubWidth + 0.6875
                    iClearOpeningHeight = oWindow.Height - 3.75

                Else

                    iClearOpeningWidth = iGlassSubWidth + 0.6875
                    iClearOpeningHeight = oWindow.Height - 4.1875


                End If

            ElseIf CC_IsQuadSliding(oWindow) Then
                ' The hinging answer is compared with "ASSA" to choose the width deduction. The
                ' width is the overall width divided by four: a 96-inch unit gives 21.625 for
                ' "ASSA" and 21.90625 otherwise.
                Dim sStateManufacture As String = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Hinging", True)
                If (sStateManufacture = "ASSA") Then

                    If (sPerformance = "Standard Performance") Then

                        iClearOpeningWidth = oWindow.Width / 4 - 2.375
                        iClearOpeningHeight = oWindow.Height - 3.75

                    Else

                        iClearOpeningWidth = oWindow.Width / 4 - 2.375
                        iClearOpeningHeight = oWindow.Height - 4.1875

                    End If
                Else
                    If (sPerformance = "Standard Performance") Then

                        iClearOpeningWidth = oWindow.Width / 4 - 2.09375
                        iClearOpeningHeight = oWindow.Height - 3.75

                    Else

                        iClearOpeningWidth = oWindow.Width / 4 - 2.09375
                        iClearOpeningHeight = oWindow.Height - 4.1875

                    End If
                End If
            ElseIf (CC_IsDoubleSlider(oWindow) Or CC_IsSingleSlider(oWindow) Or CC_IsForgentSlidingWindow(oWindow)) Then

                ' Series other than Latitude and Windquest are sized only for the Traditional and
                ' Royal product lines. Performance answers other than the three listed leave both
                ' sizes at 0.
                If oWindow.SeriesName.Contains("Latitude") = False And oWindow.SeriesName.Contains("Windquest") = False Then
                    If ((sDivisionProductLineCapacity = "Traditional") Or (sDivisionProductLineCapacity = "Royal")) Then

                        If (sPerformance = "Standard Performance") Then

                            ' Half the width minus 3.875, so a 48-inch slider gives 20.125 and
                            ' passes the width test, while 47 inches gives 19.625 and fails it.
                            iClearOpeningWidth = oWindow.Width / 2 - 3.875
                            iClearOpeningHeight = oWindow.Height - 4.6875

                        ElseIf (sPerformance = "High Performance" Or sPerformance = "High Performance - Not Rated") Then

                            iClearOpeningWidth = oWindow.Width / 2 - 3.875
                            iClearOpeningHeight = oWindow.Height - 5.0625

                        End If

                    End If
                ElseIf oWindow.SeriesName.Contains("Latitude") Then

                    ' Latitude double sliders choose deductions by frame type. Latitude single
                    ' sliders use one fixed pair for every product line.
                    If (CC_IsDoubleSlider(oWindow)) Then

                        If (sDivisionProductLineCapacity = "New Construction" Or sDivisionProductLineCapacity = "Replacement : 4 9/16"" Frame") Then

                            iClearOpeningWidth = oWindow.Width / 2 - 4
                            iClearOpeningHeight = oWindow.Height - 3.40625

                        ElseIf (sDivisionProductLineCapacity = "Replacement : 3 1/4"" Frame") Then

                            iClearOpeningWidth = oWindow.Width / 2 - 4.984375
                            iClearOpeningHeight = oWindow.Height - 5.296875
                        End If


                    ElseIf (CC_IsSingleSlider(oWindow)) Then
                        iClearOpeningWidth = oWindow.Width / 2 - 3.625
                        iClearOpeningHeight = oWindow.Height - 5
                    End If

                ElseIf oWindow.SeriesName.Contains("Windquest") Then

                    ' Windquest is sized only for single sliders. Other Windquest slider types
                    ' keep both sizes at 0.
                    If (CC_IsSingleSlider(oWindow)) Then
                             iClearOpeningWidth = oWindow.Width / 2 - 5.0625
                                iClearOpeningHeight = oWindow.Height - 5
                    End If

                End If

            ElseIf (CC_IsTripleSlider(oWindow) Or CC_IsPictureSlider(oWindow)) Then

                ' Triple and picture sliders start from the first glass sub-assembly's width, or 0
                ' when there is none.
                Dim oGlassSubs As WindowList = GetGlassSubAssemblies(oWindow)
                Dim iGlassSubWidth As Single = 0
                If oGlassSubs.Count >= 1 Then
                    iGlassSubWidth = oGlassSubs(0).Width
                End If


                If oWindow.SeriesName.Contains("Latitude") = False And oWindow.SeriesName.Contains("Windquest") = False Then
                    If ((sDivisionProductLineCapacity = "Traditional") Or (sDivisionProductLineCapacity = "Royal")) Then

                        If (sPerformance = "Standard Performance") Then

                            ' Traditional and Royal add 1.5 to the glass width. Only the height
                            ' deduction depends on performance.
                            iClearOpeningWidth = iGlassSubWidth + 1.5
                            iClearOpeningHeight = oWindow.Height - 4.6875

                        ElseIf (sPerformance = "High Performance" Or sPerformance = "High Performance - Not Rated") Then

                            iClearOpeningWidth = iGlassSubWidth + 1.5
                            iClearOpeningHeight = oWindow.Height - 5.0625

                        End If
                    End If
                ElseIf oWindow.SeriesName.Contains("Latitude") Then

                    If (CC_IsTripleSlider(oWindow)) Then

                        If (sDivisionProductLineCapacity = "New Construction" Or sDivisionProductLineCapacity = "Replacement : 4 9/16"" Frame") Then

                            ' Here the width is set only when a Sash Split answer exists, but the
                            ' height is set regardless. Without the answer the width stays 0 and
                            ' the check fails on width.
                            If oWindow.Dimensions("Sash Split") Is Nothing = False Then
                                If oWindow.Dimensions("Sash Split").CurrentAnswer Is Nothing = False Then
                                    ' A split containing "1/4" adds a little to the glass width,
                                    ' and any other split subtracts 2.125. A 22-inch glass gives
                                    ' 22.15625 or 19.875.
                                    If oWindow.Dimensions("Sash Split").CurrentAnswer.DisplayName.Contains("1/4") Then
                                        iClearOpeningWidth = iGlassSubWidth + 0.15625
                                    Else
                                        iClearOpeningWidth = iGlassSubWidth - 2.125
                                    End If
                                End If
                            End If
                            iClearOpeningHeight = oWindow.Height - 3.40625

                        ElseIf (sDivisionProductLineCapacity = "Replacement : 3 1/4"" Frame") Then
                            If oWindow.Dimensions("Sash Split") Is Nothing = False Then
                                If oWindow.Dimensions("Sash Split").CurrentAnswer Is Nothing = False Then
                                    If oWindow.Dimensions("Sash Split").CurrentAnswer.DisplayName.Contains("1/4") Then
                                        iClearOpeningWidth = iGlassSubWidth + 0.046875
                                    Else
                                        iClearOpeningWidth = iGlassSubWidth - 2.25
                                    End If
                                End If
                            End If

                            iClearOpeningHeight = oWindow.Height - 5.296875
                        End If

                    ElseIf (CC_IsPictureSlider(oWindow)) Then
                        ' For Latitude picture sliders both the width and the height are set only
                        ' when the Sash Split answer exists.
                        If oWindow.Dimensions("Sash Split") Is Nothing = False Then
                            If oWindow.Dimensions("Sash Split").CurrentAnswer Is Nothing = False Then
                                If oWindow.Dimensions("Sash Split").CurrentAnswer.DisplayName.Contains("1/4") Then
                                    iClearOpeningWidth = iGlassSubWidth - 1.09375
                                Else
                                    iClearOpeningWidth = iGlassSubWidth - 1.484375
                                End If

                                iClearOpeningHeight = oWindow.Height - 5
                            End If
                        End If
        
                    End If
                End If
            ElseIf CC_IsTiltTurn(oWindow) And oWindow.Shape = WindowTypes.Rectangular Then

                Dim sLatchType As String
                sLatchType = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Hinging", True)

                ' Only these eight hinging codes are sized for tilt-turn windows. Any other code
                ' leaves the sizes at 0.
                If (sLatchType = "TL" Or sLatchType = "TR" Or sLatchType = "TNL" Or sLatchType = "TNR" Or sLatchType = "SMTNL" Or sLatchType = "SMTNR" Or sLatchType = "IL" Or sLatchType = "IR") Then


                    ' Teutonic and Ultra use fixed deductions, and Heritage depends on the
                    ' construction type answer. Other series are not sized.
                    If oWindow.SeriesName.Contains("Teutonic") Then
                        iClearOpeningWidth = oWindow.Width - 5.9375
                        iClearOpeningHeight = oWindow.Height - 5.359375
                    ElseIf oWindow.SeriesName.Contains("Ultra") Then
                        iClearOpeningWidth = oWindow.Width - 8.8125
                        iClearOpeningHeight = oWindow.Height - 7.375
                    ElseIf oWindow.SeriesName.Contains("Heritage") Then
                        Dim sConstructionType As String = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Construction Type", True)

                        ' Construction types other than "Basic Frame" and "Finished Frame" leave
                        ' both sizes at 0.
                        If sConstructionType = "Basic Frame" Then
                            iClearOpeningWidth = oWindow.Width - 6.5
                            iClearOpeningHeight = oWindow.Height - 6.1875
                        ElseIf sConstructionType = "Finished Frame" Then
                            iClearOpeningWidth = oWindow.Width - 7.75
                            iClearOpeningHeight = oWindow.Height - 7.875
                        End If

                    End If

                End If

            End If

        End If

            ' Width and height are in inches, so dividing by 144 converts square inches to square
            ' feet for comparison with the 5.7 minimum. For example, 21.75 by 34.65625 gives
            ' 753.77 square inches, about 5.23 square feet, which fails.
            iClearOpeningArea = iClearOpeningWidth * iClearOpeningHeight / 144

            ' The checks are nested so that width, then height, then area must each pass. A
            ' failure at any level sets False. Negative sizes from small windows fail here as
            ' well.
            If (iClearOpeningWidth >= iMilenixMinClearOpeningWidth) Then
                If (iClearOpeningHeight >= iMilenixMinClearOpeningHeight) Then
                    If (iClearOpeningArea >= iMilenixMinClearOpeningArea) Then
                        bEgressQualifies = True
                    Else
                        bEgressQualifies = False
                    End If
                Else
                    bEgressQualifies = False
                End If
            Else
                bEgressQualifies = False
            End If

            ' The flag is the only output. The computed clear sizes are local and are not returned
            ' or stored.
            Return bEgressQualifies
        End Function
    End Class
