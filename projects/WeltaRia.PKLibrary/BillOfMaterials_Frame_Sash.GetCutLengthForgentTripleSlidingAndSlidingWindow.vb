' Computes the cut length for one frame or sash segment of a sliding or triple sliding window, in
' the same units as the window's Width and Height, chosen by profile code, segment orientation and
' part type. It first derives flags from the window: Forgent 2.0, sliding, triple, a one-third
' split read from the "Sash Split" dimension, and interior film finish. It then derives face frame
' and sash hinge-side flags from the hinging answer, the assembly name and the orientation. A
' Select on strProfile runs a chain of independent If statements that each overwrite dblCutLength,
' so within a case the last matching rule wins and the order of the lines matters. Each length is
' the window width divided by 2, 3 or 4, the full width, or the full height, less a fixed
' deduction; when nothing matches the result stays 0.
Imports System.Math
Imports WeltaRia.Interface
Partial Public Class BillOfMaterials_Frame_Sash
    Inherits VSAPKLibrary

    ''' <summary>
    ''' oAssembly.Name, strSegOrientation and the interior finish string must not be Nothing, since
    ''' Contains is called on them unconditionally. strPartType is read only in the MW022/MW114
    ''' case. None of the inputs is modified; the only output is the returned length.
    ''' </summary>
    Private Function GetCutLengthForgentTripleSlidingAndSlidingWindow(ByVal oWindow As Window, ByVal oAssembly As CommonLibrary.MultilevelBom, ByVal strProfile As String, ByVal strSegOrientation As String, ByVal strPartType As String)
        ' Starting at 0 means any profile, orientation, part type or flag combination that no rule
        ' matches returns 0. The value is held as Single, so results carry single-precision
        ' rounding of the deductions.
        Dim dblCutLength As Single = 0.0
        ' bForgent2_0 is tested in every profile case and picks between two deduction tables,
        ' while the sliding and triple flags pick how the width is shared. Nothing here keeps both
        ' sliding and triple from being True; where a case has rules for both, the one written
        ' later overwrites the other.
        Dim bForgent2_0 As Boolean = CSSharedFunctions.CC_IsForgent2_0(oWindow)
        Dim bForgentTriple As Boolean = CSSharedFunctions.CC_IsForgentTripleSlidingWindow(oWindow)
        Dim bForgentslidingWindow As Boolean = CSSharedFunctions.CC_IsForgentSlidingWindow(oWindow)
        ' When True, triple-window rules use a third of the width instead of a quarter or a half.
        Dim bForgentSplit13 As Boolean = False
        Dim oTmpAssembly As Window
        Dim dblWindowHeight As Single
        Dim dblWindowWidth As Single
        Dim strHingeQuestionAnswer As String
        Dim strFrameExteriorFinish As String
        Dim strFrameInteriorFinish As String

        ' Each level is checked for Nothing before the next is read, so a window with no "Sash
        ' Split" dimension or no current answer keeps bForgentSplit13 False and uses the non-split
        ' formulas.
        If (Not oWindow.Dimensions("Sash Split") Is Nothing) Then
            If (Not oWindow.Dimensions("Sash Split").CurrentAnswer Is Nothing) Then
                ' This is a substring test on BackendName, so any backend name containing the
                ' quoted text counts as the one-third split.
                If (oWindow.Dimensions("Sash Split").CurrentAnswer.BackendName.Contains("1/3 - 1/3 - 1/30.3333333")) Then
                    bForgentSplit13 = True
                End If
            End If
        End If
        oTmpAssembly = oWindow
        ' Below, the answer is compared only to the exact strings "AF" and "FA"; any other value
        ' leaves every hinge flag that depends on the answer False.
        strHingeQuestionAnswer = CSSharedFunctions.GetQuestionCurrentBackEndValue(oTmpAssembly, "Unit", "Hinging", True, "")
        ' Width and Height are read once here, and every formula below works from these two
        ' locals.
        dblWindowHeight = oWindow.Height
        dblWindowWidth = oWindow.Width
        ' Only the Finish part of each description is used. The helper's result and its Finish
        ' must not be Nothing, or the Contains tests below throw.
        strFrameInteriorFinish = CSSharedFunctions.GetSpeciesFinishColorDescription(oWindow, "Frame", "Interior", True).Finish
        strFrameExteriorFinish = CSSharedFunctions.GetSpeciesFinishColorDescription(oWindow, "Frame", "Exterior", True).Finish
        Dim bInteriorFilmFinish As Boolean = False
        Dim bExteriorFilmFinish As Boolean = False

        ' Film is detected by substring, so any finish name containing "Film" switches several
        ' cases to their film deduction. That deduction is not always larger: in MW011 it is
        ' larger under Forgent 2.0 but smaller on the plain path's sides.
        If (strFrameInteriorFinish.Contains("Film")) Then bInteriorFilmFinish = True
        If (strFrameExteriorFinish.Contains("Film")) Then bExteriorFilmFinish = True
        ' The face frame flags are read only by the MW012, MW030 and 1449 cases.
        Dim bFaceFrameRightHinged As Boolean = False
        Dim bFaceFrameLeftHinged As Boolean = False
        ' A face frame is right-hinged for a Left assembly on a Right segment with "AF", or for a
        ' Right assembly on a Left segment with "FA". VB And and Or do not short-circuit, so every
        ' Contains call runs each time.
        If (oAssembly.Name.Contains("Left") And strSegOrientation.Contains("Right")) And
            strHingeQuestionAnswer = "AF" Then bFaceFrameRightHinged = True
        If (oAssembly.Name.Contains("Right") And strSegOrientation.Contains("Left")) And
            strHingeQuestionAnswer = "FA" Then bFaceFrameRightHinged = True
        ' For triple windows the hinging answer is ignored: any assembly whose name contains Left
        ' or Right, on a segment whose orientation contains Left or Right, is treated as
        ' right-hinged. So in a triple window both face frame flags can be True for the same call.
        If ((oAssembly.Name.Contains("Right") Or oAssembly.Name.Contains("Left")) And (strSegOrientation.Contains("Left") Or strSegOrientation.Contains("Right"))) And
            bForgentTriple Then bFaceFrameRightHinged = True
        ' The mirror pairs give a left-hinged face frame: a Left assembly on a Right segment with
        ' "FA", or a Right assembly on a Left segment with "AF". When both face frame flags are
        ' True, the MW012 left-hinged rules, written later, win.
        If (oAssembly.Name.Contains("Left") And strSegOrientation.Contains("Right")) And
            strHingeQuestionAnswer = "FA" Then bFaceFrameLeftHinged = True
        If (oAssembly.Name.Contains("Right") And strSegOrientation.Contains("Left")) And
            strHingeQuestionAnswer = "AF" Then bFaceFrameLeftHinged = True
        ' A Center assembly on any Left or Right segment counts as left-hinged, whatever the
        ' hinging answer or window type.
        If (oAssembly.Name.Contains("Center") And (strSegOrientation.Contains("Right") Or strSegOrientation.Contains("Left"))) Then bFaceFrameLeftHinged = True
        ' The sash flags are read only by the 1448 and 1124 cases.
        Dim bSashRightHinged As Boolean = False
        Dim bSashLeftHinged As Boolean = False
        Dim bSashRightAsPerHinging As Boolean = False
        Dim bSashLeftAsPerHinging As Boolean = False
        ' The "Hinged" flags are the swapped reading: a Left assembly with "AF" is right-hinged
        ' and a Right assembly with "AF" is left-hinged. The "AsPerHinging" flags follow the
        ' answer directly. In a triple window every Left or Right assembly gets one of the two
        ' right-hinged flags, whatever the answer.
        If (oAssembly.Name.Contains("Left") And (strHingeQuestionAnswer = "AF" Or bForgentTriple)) Then bSashRightHinged = True 'swapping done for sash
        If (oAssembly.Name.Contains("Right") And strHingeQuestionAnswer = "AF") Then bSashLeftHinged = True
        If (oAssembly.Name.Contains("Left") And strHingeQuestionAnswer = "FA") Then bSashLeftAsPerHinging = True
        If (oAssembly.Name.Contains("Right") And (strHingeQuestionAnswer = "FA" Or bForgentTriple)) Then bSashRightAsPerHinging = True
        '----------Based on the design with respect to Profiles we are checking if a particular Profile belong to "Single Slider"---------------------------
        Select Case strProfile
            ' For this profile, head and sill take a share of the width and the sides take the
            ' full height. For example, width 72 off the Forgent 2.0 path gives 72/2 − 2.75 =
            ' 33.25 for sliding, 72/3 − 1.9375 = 22.0625 for a split triple, and 72/4 − 1.1875 =
            ' 16.8125 for any other triple.
            Case "MW015"
                ' 24, 36, 40, 48, 52, 60, 72
                Select Case strSegOrientation
                    Case "Head", "Sill"
                        ' The four blocks are exclusive on bForgent2_0 but not on the window
                        ' flags; if sliding and triple were both True, the triple block, coming
                        ' later, would overwrite the sliding value.
                        If bForgent2_0 = False And bForgentslidingWindow = True Then 'Forgent triple path was created following only BGStandard path
                            dblCutLength = (dblWindowWidth / 2) - 2.75
                        End If
                        If bForgent2_0 = False And bForgentTriple = True Then
                            If bForgentSplit13 Then
                                dblCutLength = (dblWindowWidth / 3) - 1.9375
                            Else
                                dblCutLength = (dblWindowWidth / 4) - 1.1875
                            End If
                        End If
                        ' The Forgent 2.0 deductions are smaller: width 72 gives 36 − 2.313 =
                        ' 33.687 for sliding and 18 − 0.90625 = 17.09375 for a non-split triple.
                        If bForgent2_0 = True And bForgentslidingWindow = True Then 'Forgent triple path was created following only BGStandard path
                            dblCutLength = (dblWindowWidth / 2) - 2.313
                        End If
                        If bForgent2_0 = True And bForgentTriple = True Then
                            If bForgentSplit13 Then
                                dblCutLength = (dblWindowWidth / 3) - 1.625
                            Else
                                dblCutLength = (dblWindowWidth / 4) - 0.90625
                            End If
                        End If
                    ' The film rule must follow the plain rule to replace it, and the Forgent 2.0
                    ' rule, which has no film variant, runs last. For example, height 60 gives 56,
                    ' 55.9375 with interior film, and 56.8125 under Forgent 2.0.
                    Case "LeftSide", "RightSide"
                        If bForgent2_0 = False And (bForgentslidingWindow = True Or bForgentTriple = True) Then dblCutLength = dblWindowHeight - 4 '' (2) Vertical (2-1/2" Long Vertical Mullion)
                        If bForgent2_0 = False And (bForgentslidingWindow = True Or bForgentTriple = True) And bInteriorFilmFinish Then dblCutLength = dblWindowHeight - 4.0625 'vert
                        If bForgent2_0 = True And (bForgentslidingWindow = True Or bForgentTriple = True) Then dblCutLength = dblWindowHeight - 3.1875 'vert
                End Select
            'Sungard Platflex Encompass
            Case "MW022", "MW114"
                ' Here strPartType chooses between a Short piece, which takes a share of the
                ' width, and a Long piece, which takes nearly the full width. A part type
                ' containing neither word returns 0; one containing both takes the Long value,
                ' because that line runs last on each path.
                Select Case strSegOrientation
                    Case "Head", "Sill"
                        If bForgent2_0 = False And bForgentslidingWindow = True And strPartType.Contains("Short") Then dblCutLength = (dblWindowWidth / 2) - 1.09375 '#3 Tracks and One Vertical (2-3/32" Long Vertical Mullion)
                        ' A non-split triple uses half the width, not a quarter, for the short
                        ' piece: width 72 gives 36 − 2.125 = 33.875, and with the one-third split
                        ' 24 − 0.59375 = 23.40625.
                        If bForgent2_0 = False And bForgentTriple = True And strPartType.Contains("Short") Then
                            If bForgentSplit13 Then
                                dblCutLength = (dblWindowWidth / 3) - 0.59375
                            Else
                                dblCutLength = (dblWindowWidth / 2) - 2.125
                            End If
                        End If
                        ' The Long rule covers sliding and triple alike: width 72 gives 68.875
                        ' here, or 69.65625 on the Forgent 2.0 line below.
                        If bForgent2_0 = False And (bForgentslidingWindow = True Or bForgentTriple = True) And strPartType.Contains("Long") Then dblCutLength = dblWindowWidth - 3.125 '#3  track
                        'Forgent 2.0
                        If bForgent2_0 = True And bForgentslidingWindow = True And strPartType.Contains("Short") Then dblCutLength = (dblWindowWidth / 2) - 0.71875
                        If bForgent2_0 = True And bForgentTriple = True And strPartType.Contains("Short") Then
                            If bForgentSplit13 Then
                                dblCutLength = (dblWindowWidth / 3) - 0.34375
                            Else
                                dblCutLength = (dblWindowWidth / 2) - 1.875
                            End If
                        End If
                        If bForgent2_0 = True And (bForgentslidingWindow = True Or bForgentTriple = True) And strPartType.Contains("Long") Then dblCutLength = dblWindowWidth - 2.34375 '#3  track
                End Select
            'AlveVio 3370
            Case "MW010"
                ' Only Sill and the two sides have rules; Head, or any other orientation, returns
                ' 0.
                Select Case strSegOrientation
                    Case "Sill"
                        If bForgent2_0 = False And (bForgentslidingWindow = True Or bForgentTriple = True) Then dblCutLength = dblWindowWidth - 3.4375 '#3
                        ' Under Forgent 2.0 the sill deduction differs between sliding (2.65625)
                        ' and triple (2.59375), while the plain path shares one value for both.
                        If bForgent2_0 = True And bForgentslidingWindow = True Then dblCutLength = dblWindowWidth - 2.65625 '#3
                        If bForgent2_0 = True And bForgentTriple = True Then dblCutLength = dblWindowWidth - 2.59375 '#3
                    Case "RightSide", "LeftSide"
                        If bForgent2_0 = False And (bForgentslidingWindow = True Or bForgentTriple = True) Then dblCutLength = dblWindowHeight - 3.625 '#3
                        If bForgent2_0 = True And (bForgentslidingWindow = True Or bForgentTriple = True) Then dblCutLength = dblWindowHeight - 2.875 '#3
                End Select
            'AlveVio 3BB5
            Case "MW011"
                ' This follows the same shape as MW010, but every deduction has an interior film
                ' variant chosen by If/Else rather than by a later line overwriting an earlier
                ' one.
                Select Case strSegOrientation
                    Case "Sill"
                        If bForgent2_0 = False And (bForgentslidingWindow = True Or bForgentTriple = True) Then
                            If bInteriorFilmFinish = True Then
                                dblCutLength = dblWindowWidth - 3.5
                            Else
                                dblCutLength = dblWindowWidth - 3.4375
                            End If
                        End If
                        If bForgent2_0 = True And (bForgentslidingWindow = True Or bForgentTriple = True) Then
                            If bInteriorFilmFinish = True Then
                                dblCutLength = dblWindowWidth - 2.65625
                            Else
                                dblCutLength = dblWindowWidth - 2.5625
                            End If
                        End If
                    Case "RightSide", "LeftSide"
                        If bForgent2_0 = False And (bForgentslidingWindow = True Or bForgentTriple = True) Then
                            If bInteriorFilmFinish = True Then
                                dblCutLength = dblWindowHeight - 3.59375
                            Else
                                dblCutLength = dblWindowHeight - 3.625
                            End If
                        End If
                        If bForgent2_0 = True And (bForgentslidingWindow = True Or bForgentTriple = True) Then
                            If bInteriorFilmFinish = True Then
                                dblCutLength = dblWindowHeight - 2.875
                            Else
                                dblCutLength = dblWindowHeight - 2.813
                            End If
                        End If
                End Select
            'AlveVio 9050
            Case "MW116"
                ' There is no orientation test, so every segment of this profile gets the
                ' height-based length.
                If bForgent2_0 = False And (bForgentslidingWindow = True Or bForgentTriple = True) Then dblCutLength = dblWindowHeight - 3.1875
                If bForgent2_0 = True And (bForgentslidingWindow = True Or bForgentTriple = True) Then dblCutLength = dblWindowHeight - 2.59375

                ' These lines run after the height rules and, when the double-hung check returns
                ' True, replace the height value with a width value using the same deduction. For
                ' example, width 40 gives 36.8125, or 37.40625 under Forgent 2.0. Because And does
                ' not short-circuit, the helper is called on both lines whatever bForgent2_0 is.
                If bForgent2_0 = False And CSSharedFunctions.CC_IsDoubleHung(oWindow) = True Then dblCutLength = dblWindowWidth - 3.1875
                If bForgent2_0 = True And CSSharedFunctions.CC_IsDoubleHung(oWindow) = True Then dblCutLength = dblWindowWidth - 2.59375

            'Milgard 4419
            Case "4419"
                ' There is no orientation, part type, sliding or triple check, so every segment of
                ' this profile gets a width share whenever the profile matches. Width 72 gives 24
                ' − 1.396 = 22.604 with the split, otherwise 18 − 0.625 = 17.375.
                If bForgent2_0 = False Then
                    If bForgentSplit13 Then
                        dblCutLength = (dblWindowWidth / 3) - 1.396
                    Else
                        dblCutLength = (dblWindowWidth / 4) - 0.625
                    End If
                End If
                If bForgent2_0 = True Then
                    If bForgentSplit13 Then
                        dblCutLength = (dblWindowWidth / 3) - 1.125
                    Else
                        dblCutLength = (dblWindowWidth / 4) - 0.40625
                    End If
                End If
            'Weathershield IX34
            Case "MW004"
                ' For triple windows, Head and Sill split by assembly name: Left and Right sashes
                ' take a quarter of the width plus an allowance, and Center takes half less a
                ' deduction. With the one-third split, all three use the same third-width formula.
                Select Case strSegOrientation
                    Case "Head", "Sill"
                        ' −1.375 + 0.25 nets to −1.125, so width 72 gives 34.875.
                        If bForgent2_0 = False And bForgentslidingWindow = True Then dblCutLength = (dblWindowWidth / 2) - 1.375 + 0.25
                        If bForgent2_0 = True And bForgentslidingWindow = True Then dblCutLength = (dblWindowWidth / 2) - 0.71875
                        If bForgent2_0 = False And bForgentTriple = True And (oAssembly.Name.Contains("Left") Or oAssembly.Name.Contains("Right")) Then
                            'change format to not truncate design value
                            If bForgentSplit13 Then
                                dblCutLength = (dblWindowWidth / 3) - 0.34375
                            Else
                                ' Here the quarter share is increased rather than reduced: width
                                ' 72 gives 18 + 0.40625 = 18.40625, against 24 − 0.34375 =
                                ' 23.65625 with the one-third split.
                                dblCutLength = (dblWindowWidth / 4) + 0.40625
                            End If
                        End If
                        If bForgent2_0 = True And bForgentTriple = True And (oAssembly.Name.Contains("Left") Or oAssembly.Name.Contains("Right")) Then
                            If bForgentSplit13 Then
                                dblCutLength = (dblWindowWidth / 3) - 0.0781
                            Else
                                dblCutLength = (dblWindowWidth / 4) + 0.6406
                            End If
                        End If
                        ' An assembly name containing both "Center" and "Left" or "Right" ends
                        ' with the Center value, because these blocks come after the side blocks.
                        If bForgent2_0 = False And bForgentTriple = True And oAssembly.Name.Contains("Center") Then
                            If bForgentSplit13 Then
                                dblCutLength = (dblWindowWidth / 3) - 0.34375
                            Else
                                dblCutLength = (dblWindowWidth / 2) - 1.875
                            End If
                        End If
                        If bForgent2_0 = True And bForgentTriple = True And oAssembly.Name.Contains("Center") Then
                            If bForgentSplit13 Then
                                dblCutLength = (dblWindowWidth / 3) - 0.0781
                            Else
                                dblCutLength = (dblWindowWidth / 2) - 1.5312
                            End If
                        End If
                    ' Case Else catches every orientation other than Head and Sill, not only the
                    ' two sides. Each film line comes directly after its plain line so that it can
                    ' overwrite it.
                    Case Else
                        If bForgent2_0 = False And bForgentslidingWindow = True Then
                            dblCutLength = dblWindowHeight - 3.4375
                        End If
                        If bForgent2_0 = False And bForgentslidingWindow = True And bInteriorFilmFinish Then
                            dblCutLength = dblWindowHeight - 3.5
                        End If
                        If bForgent2_0 = False And bForgentTriple = True Then
                            dblCutLength = dblWindowHeight - 3.4375
                        End If
                        If bForgent2_0 = False And bForgentTriple = True And bInteriorFilmFinish Then
                            dblCutLength = dblWindowHeight - 3.5
                        End If
                        'forgent2.0
                        If bForgent2_0 = True And bForgentslidingWindow = True Then
                            dblCutLength = dblWindowHeight - 2.625
                        End If
                        If bForgent2_0 = True And bForgentslidingWindow = True And bInteriorFilmFinish Then
                            dblCutLength = dblWindowHeight - 2.6875
                        End If
                        If bForgent2_0 = True And bForgentTriple = True Then
                            dblCutLength = dblWindowHeight - 2.625
                        End If
                        If bForgent2_0 = True And bForgentTriple = True And bInteriorFilmFinish Then
                            dblCutLength = dblWindowHeight - 2.6875
                        End If
                End Select
            'Weathershield SuperTrim
            Case "MW012"
                ' There is no orientation test; every segment uses the height. The right-hinged
                ' rules come first and the left-hinged rules last, so when both face frame flags
                ' are True the left value wins, and when neither is True the result is 0. Height
                ' 60 on the plain sliding path gives 56.34375 right-hinged (56.28125 with film)
                ' and 56.625 left-hinged.
                If bForgent2_0 = False And bForgentslidingWindow = True And bFaceFrameRightHinged Then
                    dblCutLength = dblWindowHeight - 3.65625
                End If
                If bForgent2_0 = False And bForgentslidingWindow = True And bFaceFrameRightHinged And bInteriorFilmFinish Then
                    dblCutLength = dblWindowHeight - 3.71875
                End If
                If bForgent2_0 = False And bForgentTriple = True And bFaceFrameRightHinged Then
                    dblCutLength = dblWindowHeight - 3.6875
                End If
                If bForgent2_0 = False And bForgentTriple = True And bFaceFrameRightHinged And bInteriorFilmFinish Then
                    dblCutLength = dblWindowHeight - 3.75
                End If
                If bForgent2_0 = False And (bForgentslidingWindow = True Or bForgentTriple = True) And bFaceFrameLeftHinged Then
                    dblCutLength = dblWindowHeight - 3.375
                End If
                If bForgent2_0 = False And (bForgentslidingWindow = True Or bForgentTriple = True) And bFaceFrameLeftHinged And bInteriorFilmFinish Then
                    dblCutLength = dblWindowHeight - 3.40625
                End If


                If bForgent2_0 = True And bForgentslidingWindow = True And bFaceFrameRightHinged Then
                    dblCutLength = dblWindowHeight - 2.875
                End If
                If bForgent2_0 = True And bForgentslidingWindow = True And bFaceFrameRightHinged And bInteriorFilmFinish Then
                    dblCutLength = dblWindowHeight - 2.9375
                End If
                If bForgent2_0 = True And bForgentTriple = True And bFaceFrameRightHinged Then
                    dblCutLength = dblWindowHeight - 2.875
                End If
                If bForgent2_0 = True And bForgentTriple = True And bFaceFrameRightHinged And bInteriorFilmFinish Then
                    dblCutLength = dblWindowHeight - 2.9375
                End If
                If bForgent2_0 = True And (bForgentslidingWindow = True Or bForgentTriple = True) And bFaceFrameLeftHinged Then
                    dblCutLength = dblWindowHeight - 2.59375
                End If
                If bForgent2_0 = True And (bForgentslidingWindow = True Or bForgentTriple = True) And bFaceFrameLeftHinged And bInteriorFilmFinish Then
                    dblCutLength = dblWindowHeight - 2.65625
                End If
            'Weathershield Brookside
            Case "MW040"
                ' Every rule in this case names its orientations, so any orientation other than
                ' Head, Sill, LeftSide or RightSide returns 0. Each film rule repeats its plain
                ' rule's conditions and follows it so that it can overwrite it.
                If bForgent2_0 = False And bForgentslidingWindow = True And (strSegOrientation = "Head" Or strSegOrientation = "Sill") Then '#1 Track
                    dblCutLength = (dblWindowWidth / 2) - 3.562
                End If
                If bForgent2_0 = False And bForgentslidingWindow = True And (strSegOrientation = "Head" Or strSegOrientation = "Sill") And bInteriorFilmFinish = True Then
                    dblCutLength = (dblWindowWidth / 2) - 3.59375
                End If

                ' For triple Left and Right sashes, width 72 gives 18 − 2 = 16 (15.9375 with film)
                ' without the split, and 24 − 2.78125 = 21.21875 with the one-third split.
                If bForgent2_0 = False And bForgentTriple = True And (oAssembly.Name.Contains("Left") Or oAssembly.Name.Contains("Right")) And (strSegOrientation = "Head" Or strSegOrientation = "Sill") Then '#1 Track
                    If bForgentSplit13 Then
                        dblCutLength = (dblWindowWidth / 3) - 2.78125
                    Else
                        dblCutLength = ((dblWindowWidth / 4) - 2)
                    End If
                End If

                If bForgent2_0 = False And bForgentTriple = True And (oAssembly.Name.Contains("Left") Or oAssembly.Name.Contains("Right")) And (strSegOrientation = "Head" Or strSegOrientation = "Sill") And bInteriorFilmFinish = True Then
                    If bForgentSplit13 Then
                        dblCutLength = (dblWindowWidth / 3) - 2.84375
                    Else
                        dblCutLength = ((dblWindowWidth / 4) - 2.0625)
                    End If
                End If
                ' The Center sash of a triple uses half the width: width 72 gives 36 − 4.28125 =
                ' 31.71875. With the split, it uses the same third-width formula as the sides.
                If bForgent2_0 = False And bForgentTriple = True And (oAssembly.Name.Contains("Center")) And (strSegOrientation = "Head" Or strSegOrientation = "Sill") Then '#1 Track
                    If bForgentSplit13 Then
                        dblCutLength = (dblWindowWidth / 3) - 2.78125
                    Else
                        dblCutLength = (dblWindowWidth / 2) - 4.28125
                    End If
                End If
                If bForgent2_0 = False And bForgentTriple = True And (oAssembly.Name.Contains("Center")) And (strSegOrientation = "Head" Or strSegOrientation = "Sill") And bInteriorFilmFinish = True Then
                    If bForgentSplit13 Then
                        dblCutLength = (dblWindowWidth / 3) - 2.84375
                    Else
                        dblCutLength = (dblWindowWidth / 2) - 4.34375
                    End If
                End If

                ' The sides share one deduction for sliding and triple: height 60 gives 54.125, or
                ' 54.03125 with film.
                If bForgent2_0 = False And (bForgentslidingWindow = True Or bForgentTriple = True) And (strSegOrientation = "RightSide" Or strSegOrientation = "LeftSide") Then
                    dblCutLength = dblWindowHeight - 5.875
                End If

                If bForgent2_0 = False And (bForgentslidingWindow = True Or bForgentTriple = True) And (strSegOrientation = "RightSide" Or strSegOrientation = "LeftSide") And bInteriorFilmFinish = True Then
                    dblCutLength = dblWindowHeight - 5.96875
                End If

                ' Forgent 2.0 repeats the same structure with smaller deductions; for example, a
                ' sliding head at width 72 gives 36 − 3.188 = 32.812.
                If bForgent2_0 = True And bForgentslidingWindow = True And (strSegOrientation = "Head" Or strSegOrientation = "Sill") Then
                    dblCutLength = (dblWindowWidth / 2) - 3.188
                End If
                If bForgent2_0 = True And bForgentslidingWindow = True And (strSegOrientation = "Head" Or strSegOrientation = "Sill") And bInteriorFilmFinish = True Then
                    dblCutLength = (dblWindowWidth / 2) - 3.25
                End If

                If bForgent2_0 = True And bForgentTriple = True And (oAssembly.Name.Contains("Left") Or oAssembly.Name.Contains("Right")) And (strSegOrientation = "Head" Or strSegOrientation = "Sill") Then '#1 Track
                    If bForgentSplit13 Then
                        dblCutLength = (dblWindowWidth / 3) - 2.53125
                    Else
                        dblCutLength = ((dblWindowWidth / 4) - 1.8125)
                    End If
                End If
                If bForgent2_0 = True And bForgentTriple = True And (oAssembly.Name.Contains("Left") Or oAssembly.Name.Contains("Right")) And (strSegOrientation = "Head" Or strSegOrientation = "Sill") And bInteriorFilmFinish = True Then
                    If bForgentSplit13 Then
                        dblCutLength = (dblWindowWidth / 3) - 2.5937
                    Else
                        dblCutLength = ((dblWindowWidth / 4) - 1.875)
                    End If
                End If
                If bForgent2_0 = True And bForgentTriple = True And (oAssembly.Name.Contains("Center")) And (strSegOrientation = "Head" Or strSegOrientation = "Sill") Then '#1 Track
                    If bForgentSplit13 Then
                        dblCutLength = (dblWindowWidth / 3) - 2.53125
                    Else
                        dblCutLength = (dblWindowWidth / 2) - 4
                    End If

                End If

                If bForgent2_0 = True And bForgentTriple = True And (oAssembly.Name.Contains("Center")) And (strSegOrientation = "Head" Or strSegOrientation = "Sill") And bInteriorFilmFinish = True Then
                    If bForgentSplit13 Then
                        dblCutLength = (dblWindowWidth / 3) - 2.5937
                    Else
                        dblCutLength = (dblWindowWidth / 2) - 4.0625
                    End If
                End If

                ' Height 60 gives 54.90625, or 54.78125 with interior film.
                If bForgent2_0 = True And (bForgentslidingWindow = True Or bForgentTriple = True) And (strSegOrientation = "RightSide" Or strSegOrientation = "LeftSide") Then
                    dblCutLength = dblWindowHeight - 5.09375
                End If
                If bForgent2_0 = True And (bForgentslidingWindow = True Or bForgentTriple = True) And (strSegOrientation = "RightSide" Or strSegOrientation = "LeftSide") And bInteriorFilmFinish = True Then
                    dblCutLength = dblWindowHeight - 5.21875
                End If
            'Weathershield IX39
            Case "MW020"
                ' This case mirrors MW040 without any film variants; a sliding head at width 72
                ' gives 36 − 5.187 = 30.813.
                If bForgent2_0 = False And bForgentslidingWindow = True And (strSegOrientation = "Head" Or strSegOrientation = "Sill") Then dblCutLength = (dblWindowWidth / 2) - 5.187
                If bForgent2_0 = False And bForgentTriple = True And (oAssembly.Name.Contains("Left") Or oAssembly.Name.Contains("Right")) And (strSegOrientation = "Head" Or strSegOrientation = "Sill") Then '#1 Track
                    If bForgentSplit13 Then
                        dblCutLength = (dblWindowWidth / 3) - 4.4062
                    Else
                        dblCutLength = (dblWindowWidth / 4) - 3.65625
                    End If
                End If
                ' For the Center sash of a non-split triple, width 72 gives 36 − 5.9375 = 30.0625.
                If bForgent2_0 = False And bForgentTriple = True And (oAssembly.Name.Contains("Center")) And (strSegOrientation = "Head" Or strSegOrientation = "Sill") Then '#1 Track
                    If bForgentSplit13 Then
                        dblCutLength = (dblWindowWidth / 3) - 4.4062
                    Else
                        dblCutLength = (dblWindowWidth / 2) - 5.9375
                    End If
                End If
                ' The side deductions match MW040's plain values: 54.125 here, or 54.90625 under
                ' Forgent 2.0, at height 60.
                If bForgent2_0 = False And (bForgentslidingWindow = True Or bForgentTriple = True) And (strSegOrientation = "RightSide" Or strSegOrientation = "LeftSide") Then dblCutLength = dblWindowHeight - 5.875
                If bForgent2_0 = True And bForgentslidingWindow = True And (strSegOrientation = "Head" Or strSegOrientation = "Sill") Then dblCutLength = (dblWindowWidth / 2) - 4.8125

                ' The Forgent 2.0 triple rules keep the same Left/Right versus Center split as the
                ' plain path above, with smaller deductions.
                If bForgent2_0 = True And bForgentTriple = True And (oAssembly.Name.Contains("Left") Or oAssembly.Name.Contains("Right")) And (strSegOrientation = "Head" Or strSegOrientation = "Sill") Then '#1 Track
                    If bForgentSplit13 Then
                        dblCutLength = (dblWindowWidth / 3) - 4.156
                    Else
                        dblCutLength = (dblWindowWidth / 4) - 3.4375
                    End If
                End If
                If bForgent2_0 = True And bForgentTriple = True And (oAssembly.Name.Contains("Center")) And (strSegOrientation = "Head" Or strSegOrientation = "Sill") Then '#1 Track
                    If bForgentSplit13 Then
                        dblCutLength = (dblWindowWidth / 3) - 4.156
                    Else
                        dblCutLength = (dblWindowWidth / 2) - 5.5937
                    End If
                End If
                If bForgent2_0 = True And (bForgentslidingWindow = True Or bForgentTriple = True) And (strSegOrientation = "RightSide" Or strSegOrientation = "LeftSide") Then dblCutLength = dblWindowHeight - 5.09375

            'Weathershield IX22 / TimberTech 2200
            Case "MW030"
                ' Only side segments whose face frame is right-hinged get a value; head, sill, and
                ' left-hinged-only combinations return 0. The two Forgent 2.0 lines give the same
                ' 2.875 deduction.
                If bForgent2_0 = False And bForgentslidingWindow = True And (strSegOrientation = "RightSide" Or strSegOrientation = "LeftSide") And bFaceFrameRightHinged Then dblCutLength = dblWindowHeight - 3.65625
                If bForgent2_0 = False And bForgentTriple = True And (strSegOrientation = "RightSide" Or strSegOrientation = "LeftSide") And bFaceFrameRightHinged Then dblCutLength = dblWindowHeight - 3.6875
                If bForgent2_0 = True And bForgentslidingWindow = True And (strSegOrientation = "RightSide" Or strSegOrientation = "LeftSide") And bFaceFrameRightHinged Then dblCutLength = dblWindowHeight - 2.875
                If bForgent2_0 = True And bForgentTriple = True And (strSegOrientation = "RightSide" Or strSegOrientation = "LeftSide") And bFaceFrameRightHinged Then dblCutLength = dblWindowHeight - 2.875
            'Atrium
            Case "1448"
                ' Either reading of a right-hinged sash selects the right deductions for head,
                ' sill and both sides. A left-hinged sash gets head and sill values, but a side
                ' value only where the side matches: AsPerHinging with LeftSide, or the swapped
                ' Hinged with RightSide. Width 72 gives 36 − 4.344 = 31.656 for a right-hinged
                ' head and 36 − 3.938 = 32.062 for a left-hinged one.
                If bForgent2_0 = False And bForgentslidingWindow = True And (strSegOrientation = "Head" Or strSegOrientation = "Sill") And (bSashRightHinged Or bSashRightAsPerHinging) Then dblCutLength = (dblWindowWidth / 2) - 4.344
                If bForgent2_0 = False And bForgentslidingWindow = True And (strSegOrientation = "LeftSide" Or strSegOrientation = "RightSide") And (bSashRightHinged Or bSashRightAsPerHinging) Then dblCutLength = dblWindowHeight - 3.6875
                If bForgent2_0 = False And bForgentslidingWindow = True And (strSegOrientation = "Head" Or strSegOrientation = "Sill") And (bSashLeftHinged Or bSashLeftAsPerHinging) Then dblCutLength = (dblWindowWidth / 2) - 3.938
                If bForgent2_0 = False And bForgentslidingWindow = True And (strSegOrientation = "LeftSide" Or strSegOrientation = "RightSide") And ((bSashLeftAsPerHinging And strSegOrientation = "LeftSide") Or (bSashLeftHinged And strSegOrientation = "RightSide")) Then dblCutLength = dblWindowHeight - 3.6875

                ' Triple windows have rules only for right-hinged flags and Center. Every Left or
                ' Right assembly in a triple has a right-hinged flag, so those rules cover the
                ' side sashes. A Center assembly's side segments match no rule and return 0 unless
                ' its name also contains Left or Right. Width 72 gives 18 − 2.8125 = 15.1875 for a
                ' side sash and 36 − 4.34375 = 31.65625 for Center.
                If bForgent2_0 = False And bForgentTriple = True And (strSegOrientation = "Head" Or strSegOrientation = "Sill") And (bSashRightHinged Or bSashRightAsPerHinging) Then
                    If bForgentSplit13 Then
                        dblCutLength = (dblWindowWidth / 3) - 3.583
                    Else
                        dblCutLength = (dblWindowWidth / 4) - 2.8125
                    End If
                End If
                If bForgent2_0 = False And bForgentTriple = True And (strSegOrientation = "Head" Or strSegOrientation = "Sill") And oAssembly.Name.Contains("Center") Then
                    If bForgentSplit13 Then
                        dblCutLength = (dblWindowWidth / 3) - 2.801
                    Else
                        dblCutLength = (dblWindowWidth / 2) - 4.34375
                    End If
                End If
                If bForgent2_0 = False And bForgentTriple = True And (strSegOrientation = "LeftSide" Or strSegOrientation = "RightSide") And (bSashRightHinged Or bSashRightAsPerHinging) Then dblCutLength = dblWindowHeight - 3.6875

                ' The Forgent 2.0 lines mirror the plain block above with smaller deductions and
                ' the same hinge tests.
                If bForgent2_0 = True And bForgentslidingWindow = True And (strSegOrientation = "Head" Or strSegOrientation = "Sill") And (bSashRightHinged Or bSashRightAsPerHinging) Then dblCutLength = (dblWindowWidth / 2) - 3.96875
                If bForgent2_0 = True And bForgentslidingWindow = True And (strSegOrientation = "LeftSide" Or strSegOrientation = "RightSide") And (bSashRightHinged Or bSashRightAsPerHinging) Then dblCutLength = dblWindowHeight - 2.875
                If bForgent2_0 = True And bForgentslidingWindow = True And (strSegOrientation = "Head" Or strSegOrientation = "Sill") And (bSashLeftHinged Or bSashLeftAsPerHinging) Then dblCutLength = (dblWindowWidth / 2) - 3.5625
                If bForgent2_0 = True And bForgentslidingWindow = True And (strSegOrientation = "LeftSide" Or strSegOrientation = "RightSide") And ((bSashLeftAsPerHinging And strSegOrientation = "LeftSide") Or (bSashLeftHinged And strSegOrientation = "RightSide")) Then dblCutLength = dblWindowHeight - 2.875

                ' A name containing both Center and Left or Right ends with the Center value,
                ' because that block follows this one.
                If bForgent2_0 = True And bForgentTriple = True And (strSegOrientation = "Head" Or strSegOrientation = "Sill") And (bSashRightHinged Or bSashRightAsPerHinging) Then
                    If bForgentSplit13 Then
                        dblCutLength = (dblWindowWidth / 3) - 3.331
                    Else
                        dblCutLength = (dblWindowWidth / 4) - 2.5937
                    End If
                End If
                If bForgent2_0 = True And bForgentTriple = True And (strSegOrientation = "Head" Or strSegOrientation = "Sill") And oAssembly.Name.Contains("Center") Then
                    If bForgentSplit13 Then
                        dblCutLength = (dblWindowWidth / 3) - 2.533
                    Else
                        dblCutLength = (dblWindowWidth / 2) - 3.9843
                    End If
                End If
                If bForgent2_0 = True And bForgentTriple = True And (strSegOrientation = "LeftSide" Or strSegOrientation = "RightSide") And (bSashRightHinged Or bSashRightAsPerHinging) Then dblCutLength = dblWindowHeight - 2.875

            'Amdura
            Case "1124"
                ' Only side segments get a value here. VB And binds tighter than Or, so the last
                ' group reads as (left AsPerHinging on RightSide) or (left Hinged on LeftSide) or
                ' any Center assembly. Height 60 gives 54.0625, or 54.90625 under Forgent 2.0 on
                ' the next line.
                If bForgent2_0 = False And (bForgentslidingWindow = True Or bForgentTriple = True) And (strSegOrientation = "LeftSide" Or strSegOrientation = "RightSide") And (bSashLeftAsPerHinging = True And strSegOrientation = "RightSide" Or bSashLeftHinged = True And strSegOrientation = "LeftSide" Or oAssembly.Name.Contains("Center")) Then dblCutLength = dblWindowHeight - 5.9375
                If bForgent2_0 = True And (bForgentslidingWindow = True Or bForgentTriple = True) And (strSegOrientation = "LeftSide" Or strSegOrientation = "RightSide") And (bSashLeftAsPerHinging = True And strSegOrientation = "RightSide" Or bSashLeftHinged = True And strSegOrientation = "LeftSide" Or oAssembly.Name.Contains("Center")) Then dblCutLength = dblWindowHeight - 5.09375

            'Milgard 9450 / 9512
            Case "1449"
                ' This case uses the same conditions and deductions as MW030, so only right-hinged
                ' face frame sides get a value.
                If bForgent2_0 = False And bForgentslidingWindow = True And (strSegOrientation = "RightSide" Or strSegOrientation = "LeftSide") And bFaceFrameRightHinged Then dblCutLength = dblWindowHeight - 3.65625
                If bForgent2_0 = False And bForgentTriple = True And (strSegOrientation = "RightSide" Or strSegOrientation = "LeftSide") And bFaceFrameRightHinged Then dblCutLength = dblWindowHeight - 3.6875
                If bForgent2_0 = True And bForgentslidingWindow = True And (strSegOrientation = "RightSide" Or strSegOrientation = "LeftSide") And bFaceFrameRightHinged Then dblCutLength = dblWindowHeight - 2.875
                If bForgent2_0 = True And bForgentTriple = True And (strSegOrientation = "RightSide" Or strSegOrientation = "LeftSide") And bFaceFrameRightHinged Then dblCutLength = dblWindowHeight - 2.875
        End Select
        ' Returns whatever the last matching rule assigned, or 0 when the profile, orientation,
        ' part type or flag combination matched no rule.
        Return dblCutLength
    End Function

End Class
