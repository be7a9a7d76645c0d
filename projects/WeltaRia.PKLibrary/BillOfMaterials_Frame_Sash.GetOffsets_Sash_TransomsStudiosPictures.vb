Partial Public Class BillOfMaterials_Frame_Sash
    Inherits VSAPKLibrary

    ''' <summary>
    ''' Builds the CompSettings for one sash, transom, studio or picture part of oWindow. There are
    ''' two result styles. Most profiles fill every width, length and joint code through
    ''' CreatePartGeoBOM_GetCompSettings and Return at once with bIsNewGeoGeom True. The rest only
    ''' set some O offsets, fall out of the Select, and get the current side's T width and corner
    ''' types in the shared tail with bIsNewGeoGeom False. A profile not listed takes the second
    ''' path with dW 0 and mitred corners.
    ''' </summary>
    Private Function GetOffsets_Sash_TransomsStudiosPictures(Common As WeltaRia.VSACommon, ByVal oWindow As WeltaRia.AWindow, _
            ByVal strPartDescription As String, _
            ByVal strOrientaion As String, _
            ByVal strMilenixProfileCallout As String, _
            ByVal strProfile As String,
            ByRef bIsNewGeoGeom As Boolean) As CompSettings

        ' Stays True on every early Return; only the shared tail below the profile Select sets it
        ' False.
        bIsNewGeoGeom = True
        Dim oADim As Dimension
        Dim oCompSettings As New CompSettings
        Dim strSash As String = Common.Windows(0).SeriesName

        Dim d, dW, d3, dL As Single
        Dim uMatLeft, uMatRight As ConstructionType

        d = 0.0
        d3 = 0.0
        dL = 0.0
        dW = 0.0
        uMatLeft = ConstructionType.Miter
        uMatRight = ConstructionType.Miter
        Dim dTGANotched As Single = 0.0
        ' bGA is used for the arched joint override at the end, the 1609 MDSS offset and the 6668
        ' branch; bGG blanks the top and bottom joint codes in many profiles.
        Dim bGA As Boolean = CC_IsRadiusHead(oWindow)
        Dim bGG As Boolean = CC_IsGeometric(oWindow)
        Dim bIsERD_WideStiles As Boolean = (GetQuestionCurrentBackEndValue(oWindow, "Unit", "Panel Style") = "Wide Stiles")
        ' Contains is a case-sensitive substring test, so any description holding "Stile" counts;
        ' the result is only used by the 1700/6854 case.
        Dim bIsStiles As Boolean = strPartDescription.Contains("Stile")
        Dim bIsRails As Boolean = strPartDescription.Contains("Rail")
        Dim sMatl As String = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Sash Material")
        Dim bERD_ModifyWinStiles_Rails As Boolean = False
        ' The flag becomes True only when the dimension exists, is visible, has a visible current
        ' answer, and that answer's back-end name is "Yes". A missing or hidden piece at any level
        ' leaves it False.
        oADim = oWindow.Dimensions("Modify Window Stiles and Rails")
        If Not oADim Is Nothing Then
            If oADim.Visible = True Then
                If Not oADim.CurrentAnswer Is Nothing Then
                    If oADim.CurrentAnswer.Visible = True Then
                        If oADim.CurrentAnswerBackendName = "Yes" Then
                            bERD_ModifyWinStiles_Rails = True
                        End If
                    End If
                End If
            End If
        End If
        'comp settings arguments
        'first row
        'Head, Sill, LeftSide, RightSide 'second row
        'Head, Sill, LeftSide, RightSide 'third row
        'Head, Sill, LeftSide, RightSide 'fourth row
        'Head, Sill, LeftSide, RightSide 

        Select Case strProfile
        ' 1.90625 - 0.5 = 1.40625, then 1.40625 - 1.390625 = 0.015625. Head and Sill parts pass d
        ' in the second and fourth width positions; side parts pass dW in all four.
        Case "1000" 'Studio or Trunnion
            Dim strTopM As String = "SD"
            Dim strBotM As String = "SD"
            ' On a geometric unit the top and bottom joint codes are blank instead of "SD"; the
            ' later profiles repeat this rule.
            If bGG Then strTopM = "" : strBotM = ""

            dW = 1.90625
            dL = dW - 0.5
            d = dL - 1.390625

            Select Case strOrientaion
            Case "Head", "Sill"
                'Head, Sill, LeftSide, RightSide
                'Head, Sill, LeftSide, RightSide
                'Head, Sill, LeftSide, RightSide
                'Head, Sill, LeftSide, RightSide
                'e.g. 1000 SD 4 Wood
                'e.g. 1000 SD Wood Geom
                'e.g. 1000 SD Wood Geom Rail
                CreatePartGeoBOM_GetCompSettings(dW, d, dW, d, dL, dL, dL, dL, "", "", "", _
                                                 strTopM, "", "", "", "", "", "", strBotM, "", "", "", oCompSettings)
            Case "LeftSide", "RightSide"
                'Head, Sill, LeftSide, RightSide
                'Head, Sill, LeftSide, RightSide
                'Head, Sill, LeftSide, RightSide
                'Head, Sill, LeftSide, RightSide
                'e.g. 1000 SD 4 Wood
                'e.g. 1000 SD Wood Geom
                'e.g. 1000 SD Wood Geom Stile
                CreatePartGeoBOM_GetCompSettings(dW, dW, dW, dW, dL, dL, dL, dL, "", "", "", _
                                                 strTopM, "", "", "", "", "", "", strBotM, "", "", "", oCompSettings)
            End Select
            Return oCompSettings
        Case "1219"    ' Studio/Trunnion
            Dim strTopM As String = "SD"
            Dim strBotM As String = "SD"
            If bGG Then strTopM = "" : strBotM = ""

            ' 2.625 - 0.5 = 2.125, then 2.125 - 2.109375 = 0.015625, the same d as profile 1000.
            dW = 2.625
            dL = dW - 0.5
            d = dL - 2.109375

            Select Case strOrientaion
            Case "Head", "Sill" 'e.g. 1219 SD Wood Geom, 1219 SD Wood 4Fr
                'Head, Sill, LeftSide, RightSide
                'Head, Sill, LeftSide, RightSide
                'Head, Sill, LeftSide, RightSide
                'Head, Sill, LeftSide, RightSide
                CreatePartGeoBOM_GetCompSettings(dW, d, dW, d, dL, dL, dL, dL, "", "", "", _
                                                 strTopM, "", "", "", "", "", "", strBotM, "", "", "", oCompSettings)
            Case "LeftSide", "RightSide"
                'Head, Sill, LeftSide, RightSide
                'Head, Sill, LeftSide, RightSide
                'Head, Sill, LeftSide, RightSide
                'Head, Sill, LeftSide, RightSide
                CreatePartGeoBOM_GetCompSettings(dW, dW, dW, dW, dL, dL, dL, dL, "", "", "", _
                                                 strTopM, "", "", "", "", "", "", strBotM, "", "", "", oCompSettings)
            End Select
            Return oCompSettings
        Case "1070", "1071"
            Dim strTopM As String = "SD"
            Dim strBotM As String = "SD"
            If bGG Then strTopM = "" : strBotM = ""

            ' Here the length is wider than the width: 1.625 + 0.125 = 1.75, and 1.75 - 1.734375 =
            ' 0.015625.
            dW = 1.625
            dL = dW + 0.125
            d = dL - 1.734375

            Select Case strOrientaion
            Case "Head", "Sill"
                'Head, Sill, LeftSide, RightSide
                'Head, Sill, LeftSide, RightSide
                'Head, Sill, LeftSide, RightSide
                'Head, Sill, LeftSide, RightSide
                'e.g. 1070 SD Wood Geom Spacer, 1070 SD 4 Wood
                CreatePartGeoBOM_GetCompSettings(dW, d, dW, d, dL, dL, dL, dL, "", "", "", _
                                                 strTopM, "", "", "", "", "", "", strBotM, "", "", "", oCompSettings)
            Case "LeftSide", "RightSide"
                'Head, Sill, LeftSide, RightSide
                'Head, Sill, LeftSide, RightSide
                'Head, Sill, LeftSide, RightSide
                'Head, Sill, LeftSide, RightSide
                CreatePartGeoBOM_GetCompSettings(dW, dW, dW, dW, dL, dL, dL, dL, "", "", "", _
                                                 strTopM, "", "", "", "", "", "", strBotM, "", "", "", oCompSettings)
            End Select

            Return oCompSettings
        Case "1232", "1236"
            Dim strTopM As String = "SD"
            Dim strBotM As String = "SD"
            If bGG Then strTopM = "" : strBotM = ""

            ' 2.0 + 0.125 = 2.125, then 2.125 - 2.109375 = 0.015625.
            dW = 2.0
            dL = dW + 0.125
            d = dL - 2.109375

            Select Case strOrientaion
            Case "Head", "Sill" 'e.g. 1232 SD Wood Geom Spacer, e.g. 1232 SD 4 Wood
                'Head, Sill, LeftSide, RightSide
                'Head, Sill, LeftSide, RightSide
                'Head, Sill, LeftSide, RightSide
                'Head, Sill, LeftSide, RightSide
                CreatePartGeoBOM_GetCompSettings(dW, d, dW, d, dL, dL, dL, dL, "", "", "", _
                                                 strTopM, "", "", "", "", "", "", strBotM, "", "", "", oCompSettings)
            Case "LeftSide", "RightSide"
                'Head, Sill, LeftSide, RightSide
                'Head, Sill, LeftSide, RightSide
                'Head, Sill, LeftSide, RightSide
                'Head, Sill, LeftSide, RightSide
                CreatePartGeoBOM_GetCompSettings(dW, dW, dW, dW, dL, dL, dL, dL, "", "", "", _
                                                 strTopM, "", "", "", "", "", "", strBotM, "", "", "", oCompSettings)
            End Select
            Return oCompSettings
        Case "1317" 'SL Wood Geom
            dW = 3.512
            dL = dW - 0.5
            dTGANotched = 2.21875
            dL = dW - 0.5
            ' 3.512 - 0.5 = 3.012, so d = 3.012 - 1.6875 = 1.3245.
            d = dL - 1.6875
            ' Only a Sill part gets settings; any other side returns an empty CompSettings with
            ' bIsNewGeoGeom still True.
            Select Case strOrientaion
            Case "Sill"
                'Head, Sill, LeftSide, RightSide
                'Head, Sill, LeftSide, RightSide
                'Head, Sill, LeftSide, RightSide
                'Head, Sill, LeftSide, RightSide
                CreatePartGeoBOM_GetCompSettings(dW, d, d, d, dL, dL, dL, dL, _
                                   "", "", "", "", "", "", "", "", _
                                   "SL", "SL", "SD", "", "", "", oCompSettings)
            End Select
            Return oCompSettings
        Case "1319" 'Trunnion
            Dim strTopM As String = "SD"
            If bGG = True Then strTopM = ""

            dW = 2.21875
            dL = dW - 0.50
            ' Only the Head case sets d, to 2.21875 - 0.5 - 1.6875 = 0.03125; side parts use dW
            ' and dL instead. There is no Sill case, so a sill part returns empty settings still
            ' flagged True.
            Select Case strOrientaion
            Case "Head"
                d = dL - 1.6875  'DP
                'Head, Sill, LeftSide, RightSide
                'Head, Sill, LeftSide, RightSide
                'Head, Sill, LeftSide, RightSide
                'Head, Sill, LeftSide, RightSide

                CreatePartGeoBOM_GetCompSettings(2.90625, d, dW, d, 3.03125, dL, dL, dL, _
                                  "", "", "", strTopM, "", "", "", "", _
                                  "SL", "SL", "SL", "", "", "", oCompSettings)
            Case "LeftSide", "RightSide"
                'Head, Sill, LeftSide, RightSide
                'Head, Sill, LeftSide, RightSide
                'Head, Sill, LeftSide, RightSide
                'Head, Sill, LeftSide, RightSide
                CreatePartGeoBOM_GetCompSettings(2.90625, dW, dL, dW, 3.03125, dL, dL, dL, _
                         "", "", "", strTopM, "", "", "", "", _
                         "SL", "SL", "SD", "", "", "", oCompSettings)
            End Select
            Return oCompSettings
        ' No orientation switch for 1406, 1450, 1411 or 1436: every side gets the same settings,
        ' with "T" codes and the trailing cut values 0, -0.21875, 0, -0.21875.
        Case "1406"
            dW = 4.125
            dL = dW - 0.5
            'Head, Sill, LeftSide, RightSide
            'Head, Sill, LeftSide, RightSide
            'Head, Sill, LeftSide, RightSide
            'Head, Sill, LeftSide, RightSide
            CreatePartGeoBOM_GetCompSettings(dW, 3.390625, 3.390625, 3.390625, dL, 2.890625, 2.890625, 2.890625, _
                                             "", "", "", "T", "", "", "", "", _
                                             "SL", "SL", "T", "", "", "", oCompSettings, 0.0, -0.21875, 0.0, -0.21875)
            Return oCompSettings
        Case "1450" ' Glass Filled

            dW = 3.390625
            dL = dW - 0.5
            'Head, Sill, LeftSide, RightSide
            'Head, Sill, LeftSide, RightSide
            'Head, Sill, LeftSide, RightSide
            'Head, Sill, LeftSide, RightSide
            CreatePartGeoBOM_GetCompSettings(4.125, dW, dW, dW, 3.625, dL, dL, dL, _
                                             "", "", "", "T", "", "", "", "", _
                                             "SL", "SL", "T", "", "", "", oCompSettings, 0.0, -0.21875, 0.0, -0.21875)

            Return oCompSettings

        Case "1411"

            dW = 3.26
            dL = dW + 0.125
            'Head, Sill, LeftSide, RightSide
            'Head, Sill, LeftSide, RightSide
            'Head, Sill, LeftSide, RightSide
            'Head, Sill, LeftSide, RightSide
            CreatePartGeoBOM_GetCompSettings(dW, 2.766, 2.766, 2.766, dL, 2.891, 2.891, 2.891, _
                          "", "", "", "T", "", "", "", "", _
                          "SL", "SL", "T", "", "", "", oCompSettings, 0.0, -0.21875, 0.0, -0.21875)
            Return oCompSettings
        Case "1436"

            dW = 2.766
            dL = dW + 0.125
            'Head, Sill, LeftSide, RightSide
            'Head, Sill, LeftSide, RightSide
            'Head, Sill, LeftSide, RightSide
            'Head, Sill, LeftSide, RightSide
            CreatePartGeoBOM_GetCompSettings(3.26, dW, dW, dW, 3.39025, dL, dL, dL, _
                         "", "", "", "T", "", "", "", "", _
                         "SL", "SL", "T", "", "", "", oCompSettings, 0.0, -0.21875, 0.0, -0.21875)
            Return oCompSettings
        Case "BU107" 'PwW & 1/8
            dW = 2.25 'Sash Overall
            Select Case strOrientaion
            Case "Head", "Sill"
                'Head, Sill, LeftSide, RightSide
                'Head, Sill, LeftSide, RightSide
                'Head, Sill, LeftSide, RightSide
                'Head, Sill, LeftSide, RightSide
                CreatePartGeoBOM_GetCompSettings(dW, 2.0, dW, 2.0, 1.75, 1.75, 1.75, 1.75, _
                             "", "", "", "SD", "", "", "", "", _
                             "", "", "SD", "", "", "", oCompSettings)
            ' Side parts use 1.734375 in the first and third length positions and 1.75 in the
            ' second and fourth.
            Case "LeftSide", "RightSide"
                'Head, Sill, LeftSide, RightSide
                'Head, Sill, LeftSide, RightSide
                'Head, Sill, LeftSide, RightSide
                'Head, Sill, LeftSide, RightSide
                CreatePartGeoBOM_GetCompSettings(dW, dW, dW, dW, 1.734375, 1.75, 1.734375, 1.75, _
                                 "", "", "", "SD", "", "", "", "", _
                                 "", "", "SD", "", "", "", oCompSettings)
            End Select
            Return oCompSettings
        Case "BU115" 'PwW & 1/2
            dW = 2.625
            Select Case strOrientaion
            Case "Head", "Sill"
                'Head, Sill, LeftSide, RightSide
                'Head, Sill, LeftSide, RightSide
                'Head, Sill, LeftSide, RightSide
                'Head, Sill, LeftSide, RightSide
                CreatePartGeoBOM_GetCompSettings(dW, 2.36875, dW, 2.36875, 2.125, 2.125, 2.125, 2.125, _
                             "", "", "", "SD", "", "", "", "", _
                             "", "", "SD", "", "", "", oCompSettings)
            Case "LeftSide", "RightSide"
                'Head, Sill, LeftSide, RightSide
                'Head, Sill, LeftSide, RightSide
                'Head, Sill, LeftSide, RightSide
                'Head, Sill, LeftSide, RightSide
                CreatePartGeoBOM_GetCompSettings(dW, dW, dW, dW, 2.125, 2.125, 2.125, 2.125, _
                             "", "", "", "SD", "", "", "", "", _
                             "", "", "SD", "", "", "", oCompSettings)
            End Select
            Return oCompSettings
        Case "B0015" 'PwW 6.5". These covers are cut to opening for glass. Do not include in frame opening perimeter. Thus glass is 4 5/8"
            dW = 1.959 'Cover OD
            d = 1.4255 'Sh Height
            ' Each side passes 0 in a different set of width positions; the Head call zeroes three
            ' of the four.
            Select Case strOrientaion
            Case "Head"
                'Head, Sill, LeftSide, RightSide
                'Head, Sill, LeftSide, RightSide
                'Head, Sill, LeftSide, RightSide
                'Head, Sill, LeftSide, RightSide
                CreatePartGeoBOM_GetCompSettings(0, 0, dW, 0, 1.429875, 1.429875, d, 1.429875, "", "", "", _
                         "HD", "HD", "HD", "HD", _
                         "HD", "HD", "HD", "", "", "", "", oCompSettings) 'flat head
            Case "Sill"
                'Head, Sill, LeftSide, RightSide
                'Head, Sill, LeftSide, RightSide
                'Head, Sill, LeftSide, RightSide
                'Head, Sill, LeftSide, RightSide
                CreatePartGeoBOM_GetCompSettings(dW, 0, 0, 0, d, 1.654, 1.654, 1.654, _
                         "", "", "", "", "", "", "", "", "SL", "SL", "SL", "", "", "", oCompSettings)
            Case "LeftSide", "RightSide"
                'Head, Sill, LeftSide, RightSide
                'Head, Sill, LeftSide, RightSide
                'Head, Sill, LeftSide, RightSide
                'Head, Sill, LeftSide, RightSide
                CreatePartGeoBOM_GetCompSettings(0, dW, 0, dW, 1.654, d, 1.431, d, _
                        "", "", "", "SD", "SD", "SD", "SD", "SD", "", "", "SD", "", "", "", oCompSettings)
            End Select
            Return oCompSettings
        Case "B5046" 'PwW 6.5" Ogee. Outside Joint Miter Ins. Joint Miter
            uMatLeft = ConstructionType.Miter
            uMatRight = ConstructionType.Miter
            ' dW is never set for this profile, so the shared tail writes a T width of 0. O
            ' offsets are set only for callout CSS or CSSPO; any other callout leaves them at the
            ' CompSettings defaults. With CSSPO the sides get 2.3828125, which is 3/64 more than
            ' head and sill.
            Select Case strOrientaion
            Case "Head", "Sill", "LeftSide", "RightSide"
                'Head, Sill, LeftSide, RightSide
                'Head, Sill, LeftSide, RightSide
                'Head, Sill, LeftSide, RightSide
                'Head, Sill, LeftSide, RightSide
                If strMilenixProfileCallout = "CSS" Then
                    oCompSettings.SillO = 1.6640625
                    oCompSettings.HeadO = 1.6640625
                    oCompSettings.LeftSideO = 1.6640625
                    oCompSettings.RightSideO = 1.6640625
                ElseIf strMilenixProfileCallout = "CSSPO" Then
                    oCompSettings.SillO = 2.3359375
                    oCompSettings.HeadO = 2.3359375
                    oCompSettings.LeftSideO = 2.3828125
                    oCompSettings.RightSideO = 2.3828125
                End If
            End Select
        Case "B5809" 'PwW 6.5" Ogee. Outside Joint Miter Ins. Joint Miter
            uMatLeft = ConstructionType.Miter
            uMatRight = ConstructionType.Miter
            ' As for B5046, dW stays 0, and offsets are set only for the four UCSS callouts
            ' listed.
            Select Case strOrientaion
            Case "Head", "Sill", "LeftSide", "RightSide"
                'Head, Sill, LeftSide, RightSide
                'Head, Sill, LeftSide, RightSide
                'Head, Sill, LeftSide, RightSide
                'Head, Sill, LeftSide, RightSide
                If (strMilenixProfileCallout = "UCSS" Or strMilenixProfileCallout = "UCSS706") Then
                    oCompSettings.SillO = 1.6640625
                    oCompSettings.HeadO = 1.6640625
                    oCompSettings.LeftSideO = 1.6640625
                    oCompSettings.RightSideO = 1.6640625
                ElseIf (strMilenixProfileCallout = "UCSSPO" Or strMilenixProfileCallout = "UCSSPO706") Then
                    oCompSettings.SillO = 2.3359375
                    oCompSettings.HeadO = 2.3359375
                    oCompSettings.LeftSideO = 2.3828125
                    oCompSettings.RightSideO = 2.3828125
                End If
            End Select
        Case "1398"
            dW = 1.34375
            uMatLeft = ConstructionType.Miter
            uMatRight = ConstructionType.Miter
            ' Only a Sill part sets offsets, and then only the two side offsets.
            Select Case strOrientaion
            Case "Sill"
                oCompSettings.LeftSideO = 1.703125
                oCompSettings.RightSideO = 1.703125
            End Select
        Case "1399"
            dW = 1.34375
            uMatLeft = ConstructionType.Miter
            uMatRight = ConstructionType.Miter

            Select Case strOrientaion
            Case "Head", "Sill", "LeftSide", "RightSide"
                oCompSettings.SillO = 2.9375
                oCompSettings.HeadO = 1.71875
                oCompSettings.LeftSideO = 1.703125
                oCompSettings.RightSideO = 1.703125
            End Select
        Case "1700", "6854" '4 5/8" L Side table
            ' The usual case laps with the head running through at RectHead and the sill running
            ' through at RectSill, and every O is 2.484375, which is dW minus 1/2. Only a stile on
            ' a wide-stile unit switches to side-through laps at 4.625.
            If Not (bIsERD_WideStiles And bIsStiles) Then
                dW = 2.984375
                uMatLeft = ConstructionType.LapHeadThrough
                uMatRight = ConstructionType.LapSillThrough
                'Head, Sill, LeftSide, RightSide
                'Head, Sill, LeftSide, RightSide
                'Head, Sill, LeftSide, RightSide
                'Head, Sill, LeftSide, RightSide
                Select Case strOrientaion
                Case "Head", "Sill", "LeftSide", "RightSide"
                    oCompSettings.SillO = 2.484375
                    oCompSettings.HeadO = 2.484375
                    oCompSettings.LeftSideO = 2.484375
                    oCompSettings.RightSideO = 2.484375
                End Select
            Else
                dW = 4.625  'L Side table (Problem: Spacer under a through member makes glass a issue e.g. the 1700 Rail.)
                uMatLeft = ConstructionType.LapSideThrough
                uMatRight = ConstructionType.LapSideThrough
                'Head, Sill, LeftSide, RightSide
                'Head, Sill, LeftSide, RightSide
                'Head, Sill, LeftSide, RightSide
                'Head, Sill, LeftSide, RightSide
                Select Case strOrientaion
                Case "Head", "Sill", "LeftSide", "RightSide"
                    oCompSettings.SillO = 1.5
                    oCompSettings.HeadO = 1.5
                    oCompSettings.LeftSideO = 0.125
                    oCompSettings.RightSideO = 0.125
                End Select
            End If
        Case "1608", "1714" 'Double Hung
            dW = 4.625

            uMatLeft = ConstructionType.LapSideThrough
            uMatRight = ConstructionType.LapSideThrough
            'Head, Sill, LeftSide, RightSide
            'Head, Sill, LeftSide, RightSide
            'Head, Sill, LeftSide, RightSide
            'Head, Sill, LeftSide, RightSide
            Select Case strOrientaion
            Case "Head", "Sill", "LeftSide", "RightSide"
                'e.g. W: 4 5/8' 1608 SD PWC 4 Wood Stile
                'e.g. W: 4 5/8' 1608 SD PWC Wood Geom Stile
                'Head, Sill, LeftSide, RightSide
                'Head, Sill, LeftSide, RightSide
                'Head, Sill, LeftSide, RightSide
                'Head, Sill, LeftSide, RightSide
                oCompSettings.SillO = 1.5
                oCompSettings.HeadO = 1.5
                oCompSettings.LeftSideO = 0.125
                oCompSettings.RightSideO = 0.125

            End Select
        Case "1609", "1771", "1541" 'Double Hung
            dW = 4.53125
            ' The narrower 2.4375 width applies only to 1541 side parts on a unit that is not
            ' wide-stile; head and sill keep 4.53125.
            If strProfile = "1541" And bIsERD_WideStiles = False And (strOrientaion = "LeftSide" Or strOrientaion = "RightSide") Then dW = 2.4375
            uMatLeft = ConstructionType.LapSideThrough
            uMatRight = ConstructionType.LapSideThrough
            'Head, Sill, LeftSide, RightSide
            'Head, Sill, LeftSide, RightSide
            'Head, Sill, LeftSide, RightSide
            'Head, Sill, LeftSide, RightSide
            Select Case strOrientaion
            Case "Head", "Sill", "LeftSide", "RightSide"
                'e.g. W: 4 9/16' 1609 SD PWSC 4 Wood Stile
                'e.g. W: 4 9/16' 1609 SD PWSC Wood Geom Stile
                'Head, Sill, LeftSide, RightSide
                'Head, Sill, LeftSide, RightSide
                'Head, Sill, LeftSide, RightSide
                'Head, Sill, LeftSide, RightSide
                oCompSettings.SillO = 1.9375
                oCompSettings.HeadO = 1.9375

                ' Only 1609 with callout MDSS, Wood sash material and an arched head raises head
                ' and sill O from 1.9375 to 2.0.
                If strProfile = "1609" Then
                    If strMilenixProfileCallout = "MDSS" Then
                        If sMatl = "Wood" Then
                            If bGA Then
                                oCompSettings.SillO = 2.0
                                oCompSettings.HeadO = 2.0
                            End If
                        End If
                    End If

                End If

                oCompSettings.LeftSideO = 0.125
                oCompSettings.RightSideO = 0.125

            End Select
        Case "1612", "1636", "1561", "1549"
            dW = 2.0
            Dim strTopM As String = "SD"
            Dim strBotM As String = "SD"
            If bGG Then strTopM = "" : strBotM = ""

            Select Case strOrientaion
            Case "Head", "Sill" 'e.g. 1612 SD Wood Geom
                'Head, Sill, LeftSide, RightSide
                'Head, Sill, LeftSide, RightSide
                'Head, Sill, LeftSide, RightSide
                'Head, Sill, LeftSide, RightSide
                If bIsERD_WideStiles Then
                    ' The wide-stile head and sill use fixed "SD" codes, so strTopM and strBotM do
                    ' not blank them on geometric units.
                    CreatePartGeoBOM_GetCompSettings(dW, 3.8203125, dW, 3.8203125, 2.125, 4.03125, 2.125, 4.03125, "", "", "", _
                                                     "SD", "SD", "SD", "SD", "SD", "", "", _
                                                     "SD", "", "", "", oCompSettings)
                Else
                    ' 2.0 + 0.125 - 0.2109375 = 1.9140625.
                    CreatePartGeoBOM_GetCompSettings(dW, dW + 0.125 - 0.2109375, dW, dW + 0.125 - 0.2109375, 2.125, 2.125, 2.125, 2.125, "", "", "", _
                                                     strTopM, "", "", "", "", "", "", strBotM, "", "", "", oCompSettings)
                End If
            ' Side parts get the same settings with or without wide stiles.
            Case "LeftSide", "RightSide"
                'Head, Sill, LeftSide, RightSide
                'Head, Sill, LeftSide, RightSide
                'Head, Sill, LeftSide, RightSide
                'Head, Sill, LeftSide, RightSide
                CreatePartGeoBOM_GetCompSettings(dW, dW, dW, dW, 2.125, 2.125, 2.125, 2.125, "", "", "", _
                strTopM, "", "", "", "", "", "", strBotM, "", "", "", oCompSettings)
            End Select
            Return oCompSettings

        Case "1709", "1616"
            dW = 3.90625
            dL = dW + 0.125
            Select Case strOrientaion
            Case "Head", "Sill"
                ' dL + d = 4.03125 - 0.2109375 = 3.8203125, the same value the 1612 wide-stile
                ' head uses. The "SD" codes here are not blanked for geometric units.
                d = -0.2109375
                'Head, Sill, LeftSide, RightSide
                'Head, Sill, LeftSide, RightSide
                'Head, Sill, LeftSide, RightSide
                'Head, Sill, LeftSide, RightSide
                CreatePartGeoBOM_GetCompSettings(dW, dL + d, dW, dL + d, dL, dL, dL, dL, _
                               "", "", "", "SD", "", "", "", "", _
                               "", "", "SD", "", "", "", oCompSettings)
            Case "LeftSide", "RightSide"
                'Head, Sill, LeftSide, RightSide
                'Head, Sill, LeftSide, RightSide
                'Head, Sill, LeftSide, RightSide
                'Head, Sill, LeftSide, RightSide
                If bIsERD_WideStiles Then
                    ' Wide-stile sides put 2.0 and 2.125 in the first and third positions, and
                    ' keep dW and dL in the second and fourth.
                    CreatePartGeoBOM_GetCompSettings(2.0, dW, 2.0, dW, 2.125, dL, 2.125, dL, _
                                                     "", "", "", "SD", "SD", "SD", "SD", "SD", _
                                                     "", "", "SD", "", "", "", oCompSettings)
                Else
                    CreatePartGeoBOM_GetCompSettings(dW, dW, dW, dW, dL, dL, dL, dL, _
                                                     "", "", "", "SD", "", "", "", "", _
                                                     "", "", "SD", "", "", "", oCompSettings)
                End If

            End Select
            Return oCompSettings
        Case "1637", "6768" 'Wood Cassette "C" Channel
            dW = 2.28125
            uMatLeft = ConstructionType.LapSideThrough
            uMatRight = ConstructionType.LapSideThrough
            'Head, Sill, LeftSide, RightSide
            'Head, Sill, LeftSide, RightSide
            'Head, Sill, LeftSide, RightSide
            'Head, Sill, LeftSide, RightSide
            Select Case strOrientaion
            Case "Head", "Sill", "LeftSide", "RightSide"
                oCompSettings.SillO = 0.125
                oCompSettings.HeadO = 0.125
                oCompSettings.LeftSideO = 0.125
                oCompSettings.RightSideO = 0.125
            End Select
        Case "6867", "6844" 'Wood Cassette
            Dim strTopM As String = "SD"
            Dim strBotM As String = "SD"
            If bGG Then strTopM = "" : strBotM = ""

            dW = 2.5
            ' d3 is 2.5, or 4.5 on wide-stile units. Each length is its width plus 1/8, e.g. 4.5 +
            ' 0.125 = 4.625. There is no orientation switch, so all sides match.
            d3 = dW
            If bIsERD_WideStiles Then d3 = 4.5
            'Head, Sill, LeftSide, RightSide
            'Head, Sill, LeftSide, RightSide
            'Head, Sill, LeftSide, RightSide
            'Head, Sill, LeftSide, RightSide
            CreatePartGeoBOM_GetCompSettings(dW, d3, dW, d3, dW + 0.125, d3 + 0.125, dW + 0.125, d3 + 0.125, _
                                              "", "", "", strTopM, "", "", "", "", _
                                              "", "", strBotM, "", "", "", oCompSettings)
            Return oCompSettings

        Case "6869", "6849"
            Dim strTopM As String = "SD"
            Dim strBotM As String = "SD"
            If bGG Then strTopM = "" : strBotM = ""

            dW = 4.5
            ' Widths 2.5 go in the first and third positions and 4.5 in the second and fourth,
            ' each length 1/8 more.
            d = 2.5
            'Head, Sill, LeftSide, RightSide
            'Head, Sill, LeftSide, RightSide
            'Head, Sill, LeftSide, RightSide
            'Head, Sill, LeftSide, RightSide
            CreatePartGeoBOM_GetCompSettings(d, dW, d, dW, d + 0.125, dW + 0.125, d + 0.125, dW + 0.125, _
                                              "", "", "", strTopM, "", "", "", "", _
                                              "", "", strBotM, "", "", "", oCompSettings)


            Return oCompSettings

        ' Every side gets the same settings and no joint codes.
        Case "1642" 'Cottage
            dW = 1.8125
            dL = dW + 0.125
            'Head, Sill, LeftSide, RightSide
            'Head, Sill, LeftSide, RightSide
            'Head, Sill, LeftSide, RightSide
            'Head, Sill, LeftSide, RightSide
            CreatePartGeoBOM_GetCompSettings(dW, dW, dW, dW, dL, dL, dL, dL, _
                                             "", "", "", "", "", "", "", "", _
                                             "", "", "", "", "", "", oCompSettings)

            Return oCompSettings
        Case "6668" 'Cottage Mullion
            ' 	Room to Glass Gap(Heigth)	-	=3/16"
            '	OD	-	=7/8"
            '	Room to Glass Gap	-	=0
            '	ID	-	=13/16"
            If bGA = True Or bGG = True Then
                ' On arched or geometric units every side gets 1.8125 / 1.9375 with no joint
                ' codes. Otherwise the code depends on the side: "HD" for the head, "SD" for the
                ' sides and "SL" for the sill.
                dW = 1.8125
                dL = dW + 0.125
                'Head, Sill, LeftSide, RightSide
                'Head, Sill, LeftSide, RightSide
                'Head, Sill, LeftSide, RightSide
                'Head, Sill, LeftSide, RightSide
                CreatePartGeoBOM_GetCompSettings(dW, dW, dW, dW, dL, dL, dL, dL, "", "", "", _
                        "", "", "", "", "", "", "", "", "", "", "", oCompSettings)
                Return oCompSettings
            Else
                'Head, Sill, LeftSide, RightSide
                'Head, Sill, LeftSide, RightSide
                'Head, Sill, LeftSide, RightSide
                'Head, Sill, LeftSide, RightSide
                dW = 1.8125
                ' An orientation matching none of these cases returns empty settings.
                Select Case strOrientaion
                Case "Head"
                    CreatePartGeoBOM_GetCompSettings(dW, dW, dW, dW, 1.9375, 1.921875, 1.9375, 1.921875, "", "", "", _
                            "HD", " ", "", "", "", "", "", "", "", "", "", oCompSettings)
                Case "LeftSide", "RightSide"
                    'Head, Sill, LeftSide, RightSide
                    'Head, Sill, LeftSide, RightSide
                    'Head, Sill, LeftSide, RightSide
                    'Head, Sill, LeftSide, RightSide
                    CreatePartGeoBOM_GetCompSettings(dW, dW, dW, dW, 1.9375, 1.921875, 1.9375, 1.921875, "", "", "", _
                            "SD", " ", "", "", "", "", "", "SD", "", "", "", oCompSettings)
                Case "Sill"
                    'Head, Sill, LeftSide, RightSide
                    'Head, Sill, LeftSide, RightSide
                    'Head, Sill, LeftSide, RightSide
                    'Head, Sill, LeftSide, RightSide
                    CreatePartGeoBOM_GetCompSettings(dW, dW, dW, dW, 1.9375, 1.921875, 1.9375, 1.921875, "", "", "", _
                                                  "", "", "", "", "", "", "", "SL", "", "", "", oCompSettings)
                End Select
                Return oCompSettings
            End If

        Case "BU316" '2 7/16 PWC & 1/8
            dW = 2.4375 'Sash Overall

            Dim strTopM As String = "SD"
            Dim strBotM As String = "SD"
            If bGG Then strTopM = "" : strBotM = ""

            Select Case strOrientaion
            Case "Head", "Sill"
                'Head, Sill, LeftSide, RightSide
                'Head, Sill, LeftSide, RightSide
                'Head, Sill, LeftSide, RightSide
                'Head, Sill, LeftSide, RightSide
                CreatePartGeoBOM_GetCompSettings(dW, 2.203125, dW, 2.203125, 1.9375, 1.9375, 1.9375, 1.9375, _
                             "", "", "", strTopM, "", "", "", "", _
                             "", "", strBotM, "", "", "", oCompSettings)
            Case "LeftSide", "RightSide"
                'Head, Sill, LeftSide, RightSide
                'Head, Sill, LeftSide, RightSide
                'Head, Sill, LeftSide, RightSide
                'Head, Sill, LeftSide, RightSide
                CreatePartGeoBOM_GetCompSettings(dW, dW, dW, dW, 1.9375, 1.9375, 1.9375, 1.9375, _
                             "", "", "", strTopM, "", "", "", "", _
                             "", "", strBotM, "", "", "", oCompSettings)
            End Select

            Return oCompSettings
        Case "BU321", "BU322" 'Glass to Wood
            '        BU321, BU322    3 9/16" OD	-	=1/8"
            '	ID	-	=15/16"
            '	Glass to Wood	-	=1/4"
            '	Ext	-	=1/16"
            dL = 2.21875
            ' dW = 2.21875 - 0.5 = 1.71875 and d = 3.515625 - 0.5 = 3.015625. Head and Sill use
            ' 1.71875 + 0.234375 = 1.953125 in the second and fourth positions.
            dW = dL - 0.5
            d3 = 3.515625
            d = d3 - 0.5
            'Head, Sill, LeftSide, RightSide
            'Head, Sill, LeftSide, RightSide
            'Head, Sill, LeftSide, RightSide
            'Head, Sill, LeftSide, RightSide
            Select Case strOrientaion
            Case "Head", "Sill"
                CreatePartGeoBOM_GetCompSettings(d3, dW + 0.234375, dL, dW + 0.234375, d, dW, dW, dW, _
                                 "", "", "", "SD", "", "", "", "", _
                                 "", "", "SD", "", "", "", oCompSettings)
            Case "LeftSide", "RightSide"
                'Head, Sill, LeftSide, RightSide
                'Head, Sill, LeftSide, RightSide
                'Head, Sill, LeftSide, RightSide
                'Head, Sill, LeftSide, RightSide
                CreatePartGeoBOM_GetCompSettings(d3, dL, dL, dL, d, dW, dW, dW, _
                                 "", "", "", "SD", "", "", "", "", _
                                 "", "", "SD", "", "", "", oCompSettings)
            End Select

            Return oCompSettings
        Case "BU310", "BU882"
            ' BU310, BU882	3 3/8" OD	-	=1/8"
            '	ID	-	=3 1/8"
            'Glass to Wood - =5/16"
            '	Ext	-	=1/8'
            d3 = 3.397
            ' These sizes are held as Single, so decimals such as 3.397 carry small rounding. dW =
            ' 2.897, dIDL = 2.678 and dOverallL = 3.649.
            dW = d3 - 0.5
            Dim dID As Single = 3.178
            Dim dIDL As Single = dID - 0.5
            Dim dOverall As Single = 4.149
            Dim dOverallL As Single = dOverall - 0.5

            Dim strTopM As String = "SD"
            Dim strBotM As String = "SD"
            If bGG Then strTopM = "" : strBotM = ""

            'Head, Sill, LeftSide, RightSide
            'Head, Sill, LeftSide, RightSide
            'Head, Sill, LeftSide, RightSide
            'Head, Sill, LeftSide, RightSide
            Select Case strOrientaion
            Case "Head", "Sill"
                ' dIDL + 0.265625 = 2.943625.
                CreatePartGeoBOM_GetCompSettings(dOverall, dIDL + 0.265625, d3, dIDL + 0.265625, dOverallL, dIDL, dW, dIDL, _
                                 "", "", "", strTopM, "", "", "", "", _
                                 "", "", strBotM, "", "", "", oCompSettings)
            Case "LeftSide", "RightSide"
                'Head, Sill, LeftSide, RightSide
                'Head, Sill, LeftSide, RightSide
                'Head, Sill, LeftSide, RightSide
                'Head, Sill, LeftSide, RightSide
                CreatePartGeoBOM_GetCompSettings(dOverall, dID, d3, dID, dOverallL - 0.046, dIDL, dW, dIDL, _
                                 "", "", "", strTopM, "", "", "", "", _
                                 "", "", strBotM, "", "", "", oCompSettings)
            End Select
            Return oCompSettings
        Case "BU611", "BU615", "BU622"
            'BU611	PwW 2 5/8	-        =1/4" Wood - Needs to be set back.
            ' BU615	PwW 6	-	=1/4 Wood
            'BU622	2 13/16 Metal - =1/16 Ext.
            Dim ss As String = ""
            If strProfile = "BU611" Then ss = 2.625
            If strProfile = "BU622" Then ss = 2.828125
            If strProfile = "BU612" Then ss = 4.53125
            If strProfile = "BU615" Then ss = 6
            dW = ss
            ' Wide stiles win over the modify-stiles answer; the measured sizes from the glass
            ' sub-unit are read only when the unit is not wide-stile and the answer is "Yes".
            If bIsERD_WideStiles Then
                CreatePartGeoBOM_GetCompSettings(dW, 4.296875, dW, 4.296875, 2.125, 4.03125, 2.125, 4.03125, "", "", "", _
                                                 "SD", "SD", "SD", "SD", "SD", "", "", _
                                                 "SD", "", "", "", oCompSettings)

            ElseIf bERD_ModifyWinStiles_Rails Then
                Dim bottom As Single = 0
                Dim left As Single = 0
                Dim top As Single = 0
                Dim right As Single = 0
                Dim bottomIn As Single = 0
                Dim leftIn As Single = 0
                Dim topIn As Single = 0
                Dim rightIn As Single = 0
                Dim dLTGACutPartW As Single = 0
                Dim dRTGACutPartW As Single = 0
                Dim dTTGACutPartW As Single = 0
                Dim dBTGACutPartW As Single = 0
                bottom = 0
                left = dW
                top = 0
                right = 0
                bottomIn = 0
                leftIn = 0
                topIn = 0
                rightIn = 0
                dLTGACutPartW = 0
                dRTGACutPartW = 0
                dTTGACutPartW = 0
                dBTGACutPartW = 0
                ' Only the first Glass sub-unit is read, because of the Exit For below. With no
                ' Glass sub-unit the loop body never runs, so the call below gets left = dW and 0
                ' for every other width, inner width and cut.
                For Each oChildAWin In CommonConstants.FindSubUnits(oWindow, "Glass")
                    oADim = oChildAWin.Dimensions("Window Bottom Rail")
                    If Not oADim Is Nothing Then
                        If oADim.Visible Then
                            bottom = oADim.Value
                            ' Snaps the measured size to the stock width whose band holds it; each band
                            ' ends 1/8 above its stock width. For example, 2.9 gives 2.828125 and 4.6
                            ' gives 4.53125. A value above the top band keeps the size taken from the
                            ' dimension.
                            Select Case oADim.Value
                            Case Is <= 2.75
                                bottom = 2.625
                            Case Is <= 2.953125
                                bottom = 2.828125
                            Case Is <= 4.65625
                                bottom = 4.53125
                            Case Is <= 6.125
                                bottom = 6.0
                            End Select
                        End If
                    End If

                    oADim = oChildAWin.Dimensions("Window Top Rail")
                    If Not oADim Is Nothing Then
                        If oADim.Visible Then
                            top = oADim.Value
                            Select Case oADim.Value
                            Case Is <= 2.75
                                top = 2.625
                            Case Is <= 2.953125
                                top = 2.828125
                            Case Is <= 4.65625
                                top = 4.53125
                            Case Is <= 6.125
                                top = 6.0
                            End Select
                        End If
                    End If

                    oADim = oChildAWin.Dimensions("Window Left Stile")
                    If Not oADim Is Nothing Then
                        If oADim.Visible Then
                            left = oADim.Value
                            ' In this case the stile bands end at 6.1875 and snap to 6.0625, unlike the
                            ' rail bands, which stop at 6.125 and 6.0.
                            Select Case oADim.Value
                            Case Is <= 2.75
                                left = 2.625
                            Case Is <= 2.953125
                                left = 2.828125
                            Case Is <= 4.65625
                                left = 4.53125
                            Case Is <= 6.1875
                                left = 6.0625
                            End Select
                        End If
                    End If

                    oADim = oChildAWin.Dimensions("Window Right Stile")
                    If Not oADim Is Nothing Then
                        If oADim.Visible Then
                            right = oADim.Value
                            Select Case oADim.Value
                            Case Is <= 2.75
                                right = 2.625
                            Case Is <= 2.953125
                                right = 2.828125
                            Case Is <= 4.65625
                                right = 4.53125
                            Case Is <= 6.1875
                                right = 6.0625
                            End Select
                        End If
                    End If

                    ' Inner widths are 1/2 less than the snapped widths, e.g. 2.625 gives 2.125.
                    bottomIn = bottom - 0.5
                    leftIn = left - 0.5
                    topIn = top - 0.5
                    rightIn = right - 0.5

                    ' Cut widths are 0.265625 minus an inner stile width, so they are negative for
                    ' every stock size: left 2.625 gives 0.265625 - 2.125 = -1.859375. The left
                    ' and top cut slots stay 0.
                    dRTGACutPartW = 0.265625 - leftIn
                    dBTGACutPartW = 0.265625 - rightIn
                    Exit For
                Next 'oChildAWin

                ' When the sizes come from the glass sub-unit, all eight joint codes are "T".
                CreatePartGeoBOM_GetCompSettings(bottom, left, top, right, bottomIn, leftIn, topIn, rightIn, _
                             "", "", "", _
                             "T", "T", "T", "T", "T", "T", "T", "T", "", "", "", oCompSettings, _
                             dLTGACutPartW, dRTGACutPartW, dTTGACutPartW, dBTGACutPartW)

            Else
                'BU611   With gasket glass
                Dim strTopM As String = "SD"
                Dim strBotM As String = "SD"
                If bGG Then strTopM = "" : strBotM = ""
                'Head, Sill, LeftSide, RightSide
                'Head, Sill, LeftSide, RightSide
                'Head, Sill, LeftSide, RightSide
                'Head, Sill, LeftSide, RightSide
                Select Case strOrientaion
                Case "Head", "Sill"
                    CreatePartGeoBOM_GetCompSettings(dW, 2.375, dW, 2.375, 2.125, 2.125, 2.125, 2.125, _
                                 "", "", "", strTopM, "", "", "", "", _
                                 "", "", strBotM, "", "", "", oCompSettings)
                Case "LeftSide", "RightSide"
                    'Head, Sill, LeftSide, RightSide
                    'Head, Sill, LeftSide, RightSide
                    'Head, Sill, LeftSide, RightSide
                    'Head, Sill, LeftSide, RightSide
                    CreatePartGeoBOM_GetCompSettings(dW, dW, dW, dW, 2.125, 2.125, 2.125, 2.125, _
                               "", "", "", strTopM, "", "", "", "", _
                               "", "", strBotM, "", "", "", oCompSettings)
                End Select
            End If
            Return oCompSettings

        Case "1358", "1778"
            'Combos
            dW = 2.4375
            uMatLeft = ConstructionType.LapSideThrough
            uMatRight = ConstructionType.LapSideThrough
            'Head, Sill, LeftSide, RightSide
            'Head, Sill, LeftSide, RightSide
            'Head, Sill, LeftSide, RightSide
            'Head, Sill, LeftSide, RightSide
            Select Case strOrientaion
            ' On wide-stile units the side offsets drop from 1.9375 to 0.125.
            Case "Head", "Sill", "LeftSide", "RightSide"
                'Head, Sill, LeftSide, RightSide
                'Head, Sill, LeftSide, RightSide
                'Head, Sill, LeftSide, RightSide
                'Head, Sill, LeftSide, RightSide
                oCompSettings.SillO = 1.9375
                oCompSettings.HeadO = 1.9375
                oCompSettings.LeftSideO = 1.9375
                oCompSettings.RightSideO = 1.9375
                If bIsERD_WideStiles = True Then
                    oCompSettings.LeftSideO = 0.125
                    oCompSettings.RightSideO = 0.125
                End If
            End Select

        Case "1858"
            Dim strTopM As String = "SD"
            Dim strBotM As String = "SD"
            If bGG Then strTopM = "" : strBotM = ""
            dW = 2.5
            'Head, Sill, LeftSide, RightSide
            'Head, Sill, LeftSide, RightSide
            'Head, Sill, LeftSide, RightSide
            'Head, Sill, LeftSide, RightSide
            Select Case strOrientaion
            Case "Head", "Sill"
                ' 2.5 - 0.625 = 1.875 in the second and fourth width positions.
                CreatePartGeoBOM_GetCompSettings(dW, dW - 0.625, dW, dW - 0.625, 2.0, 2.0, 2.0, 2.0, "", "", "", _
                         strTopM, "", "", "", "", "", "", strBotM, "", "", "", oCompSettings)
            Case "LeftSide", "RightSide"
                'Head, Sill, LeftSide, RightSide
                'Head, Sill, LeftSide, RightSide
                'Head, Sill, LeftSide, RightSide
                'Head, Sill, LeftSide, RightSide
                CreatePartGeoBOM_GetCompSettings(dW, dW, dW, dW, 2.0, 2.0, 2.0, 2.0, "", "", "", _
         strTopM, "", "", "", "", "", "", strBotM, "", "", "", oCompSettings)
            End Select
            Return oCompSettings
        Case "BU612"
            'OD - = 4 17/32
            '	ID	-	=4 Rough Cut Length on IN?
            'Glass to Wood	-	=0
            'Ext	-	=1/32
            dW = 4.53125
            Select Case strOrientaion
            Case "Head", "Sill"
                'Head, Sill, LeftSide, RightSide
                'Head, Sill, LeftSide, RightSide
                'Head, Sill, LeftSide, RightSide
                'Head, Sill, LeftSide, RightSide
                CreatePartGeoBOM_GetCompSettings(dW, 4.296875, dW, 4.296875, 4.03125, 4.03125, 4.03125, 4.03125, _
                           "", "", "", "SD", "", "", "", "", _
                           "", "", "SD", "", "", "", oCompSettings)
            Case "LeftSide", "RightSide"
                ' On side parts, callout UID214 is tested first, and the modify-stiles answer is
                ' only consulted for other callouts. Head and sill parts always use the fixed
                ' 4.296875 / 4.03125 settings.
                If strMilenixProfileCallout = "UID214" Then
                    If bIsERD_WideStiles Then
                        CreatePartGeoBOM_GetCompSettings(2.625, dW, 2.625, dW, 2.125, 4.03125, 2.125, 4.03125, "", "", "", _
                                                          "SD", "SD", "SD", "SD", "SD", "", "", _
                                                          "SD", "", "", "", oCompSettings)
                    Else
                        CreatePartGeoBOM_GetCompSettings(dW, dW, dW, dW, 4.03125, 4.03125, 4.03125, 4.03125, "", "", "", _
                                       "SD", "", "", "", "", "", "", "SD", "", "", "", oCompSettings)
                    End If

                ElseIf bERD_ModifyWinStiles_Rails Then
                    Dim bottom As Single = 0
                    Dim left As Single = 0
                    Dim top As Single = 0
                    Dim right As Single = 0
                    Dim bottomIn As Single = 0
                    Dim leftIn As Single = 0
                    Dim topIn As Single = 0
                    Dim rightIn As Single = 0
                    Dim dLTGACutPartW As Single = 0
                    Dim dRTGACutPartW As Single = 0
                    Dim dTTGACutPartW As Single = 0
                    Dim dBTGACutPartW As Single = 0
                    bottom = 0
                    left = dW
                    top = 0
                    right = 0
                    bottomIn = 0
                    leftIn = 0
                    topIn = 0
                    rightIn = 0
                    dLTGACutPartW = 0
                    dRTGACutPartW = 0
                    dTTGACutPartW = 0
                    dBTGACutPartW = 0
                    For Each oChildAWin In CommonConstants.FindSubUnits(oWindow, "Glass")
                        oADim = oChildAWin.Dimensions("Window Bottom Rail")
                        If Not oADim Is Nothing Then
                            If oADim.Visible Then
                                bottom = oADim.Value
                                Select Case oADim.Value
                                Case Is <= 2.75
                                    bottom = 2.625
                                Case Is <= 2.953125
                                    bottom = 2.828125
                                Case Is <= 4.65625
                                    bottom = 4.53125
                                Case Is <= 6.125
                                    bottom = 6.0
                                End Select
                            End If
                        End If

                        oADim = oChildAWin.Dimensions("Window Top Rail")
                        If Not oADim Is Nothing Then
                            If oADim.Visible Then
                                top = oADim.Value
                                Select Case oADim.Value
                                Case Is <= 2.75
                                    top = 2.625
                                Case Is <= 2.953125
                                    top = 2.828125
                                Case Is <= 4.65625
                                    top = 4.53125
                                Case Is <= 6.125
                                    top = 6.0
                                End Select
                            End If
                        End If

                        oADim = oChildAWin.Dimensions("Window Left Stile")
                        If Not oADim Is Nothing Then
                            If oADim.Visible Then
                                left = oADim.Value
                                ' Here the stile bands stop at 6.125 and snap to 6.0, the same as the
                                ' rails.
                                Select Case oADim.Value
                                Case Is <= 2.75
                                    left = 2.625
                                Case Is <= 2.953125
                                    left = 2.828125
                                Case Is <= 4.65625
                                    left = 4.53125
                                Case Is <= 6.125
                                    left = 6.0
                                End Select
                            End If
                        End If

                        oADim = oChildAWin.Dimensions("Window Right Stile")
                        If Not oADim Is Nothing Then
                            If oADim.Visible Then
                                right = oADim.Value
                                Select Case oADim.Value
                                Case Is <= 2.75
                                    right = 2.625
                                Case Is <= 2.953125
                                    right = 2.828125
                                Case Is <= 4.65625
                                    right = 4.53125
                                Case Is <= 6.125
                                    right = 6.0
                                End Select
                            End If
                        End If

                        bottomIn = bottom - 0.5
                        leftIn = left - 0.5
                        topIn = top - 0.5
                        rightIn = right - 0.5

                        dRTGACutPartW = 0.265625 - leftIn
                        dBTGACutPartW = 0.265625 - rightIn
                        Exit For
                    Next 'oChildAWin

                    CreatePartGeoBOM_GetCompSettings(bottom, left, top, right, bottomIn, leftIn, topIn, rightIn, _
                                   "", "", "", _
                                   "T", "T", "T", "T", "T", "T", "T", "T", "", "", "", oCompSettings, _
                                   dLTGACutPartW, dRTGACutPartW, dTTGACutPartW, dBTGACutPartW)

                Else
                    CreatePartGeoBOM_GetCompSettings(2.625, dW, 2.625, dW, 2.125, 4.03125, 2.125, 4.03125, _
                                         "", "", "", "SD", "", "", "", "", _
                                         "", "", "SD", "", "", "", oCompSettings)
                End If

            End Select
            Return oCompSettings
        Case "BU650"
            'Cable Set		0.0078215 Rule of Thumb of a cable Mfg.
            dW = 3
            d3 = dW

            If bIsERD_WideStiles Then
                'Head, Sill, LeftSide, RightSide
                'Head, Sill, LeftSide, RightSide
                'Head, Sill, LeftSide, RightSide
                'Head, Sill, LeftSide, RightSide
                d3 = 5.0
                ' 5 - 0.0078215 = 4.9921785; the lengths are each width less 1/2.
                CreatePartGeoBOM_GetCompSettings(dW, d3 - 0.0078215, dW, d3 - 0.0078215, dW - 0.5, d3 - 0.5, dW - 0.5, d3 - 0.5, "", "", "", _
                            "SD", "SD", "SD", "SD", "SD", "", "", _
                            "SD", "", "", "", oCompSettings)
            Else
                Dim strTopM As String = "SD"
                Dim strBotM As String = "SD"
                If bGG Then strTopM = "" : strBotM = ""
                'Head, Sill, LeftSide, RightSide
                'Head, Sill, LeftSide, RightSide
                'Head, Sill, LeftSide, RightSide
                'Head, Sill, LeftSide, RightSide
                Select Case strOrientaion
                Case "Head", "Sill" 'e.g. BU650 2 11/16 OD Four Frame Spline Mullion
                    ' Here d3 equals dW, so 3 - 0.0078215 = 2.9921785 and the lengths are 2.5.
                    CreatePartGeoBOM_GetCompSettings(dW, dW - 0.0078215, d3, dW - 0.0078215, d3 - 0.5, dW - 0.5, d3 - 0.5, dW - 0.5, "", "", "", _
                                strTopM, "", "", "", "", "", "", strBotM, "", "", "", oCompSettings)
                Case "LeftSide", "RightSide"
                    ' Side lengths take 3/8 off instead of 1/2: 3 - 0.375 = 2.625.
                    CreatePartGeoBOM_GetCompSettings(d3, dW, dW, dW, d3 - 0.375, dW - 0.375, d3 - 0.375, dW - 0.375, _
                                "", "", "", strTopM, "", "", "", "", _
                                "", "", strBotM, "", "", "", oCompSettings)
                End Select
            End If
            Return oCompSettings
        Case "BU651"
            dW = 3
            d3 = 5
            'Head, Sill, LeftSide, RightSide
            'Head, Sill, LeftSide, RightSide
            'Head, Sill, LeftSide, RightSide
            'Head, Sill, LeftSide, RightSide
            Select Case strOrientaion
            Case "Head", "Sill"
                ' 5 - 0.0078215 = 4.9921785. Codes are fixed "SD" on all sides, whatever the
                ' shape.
                CreatePartGeoBOM_GetCompSettings(dW, d3 - 0.0078215, dW, d3 - 0.0078215, dW - 0.5, d3 - 0.5, dW - 0.5, d3 - 0.5, "", "", "", _
                            "SD", "SD", "SD", "SD", "SD", "", "", _
                            "SD", "", "", "", oCompSettings)
            Case "LeftSide", "RightSide"
                CreatePartGeoBOM_GetCompSettings(dW, d3, dW, d3, dW - 0.5, d3 - 0.5, dW - 0.5, d3 - 0.5, "", "", "", _
                            "SD", "SD", "SD", "SD", "SD", "", "", _
                            "SD", "", "", "", oCompSettings)
            End Select
            Return oCompSettings
        Case "B0006"      '        B0006   PwW 3 1/16"(Closed Cell Extruded Vinyl Wedge) Ext of 1/16 Per Side.  Spacer does not effect glass.
            dW = 3.0625
            uMatLeft = ConstructionType.LapSideThrough
            uMatRight = ConstructionType.LapSideThrough
            'Head, Sill, LeftSide, RightSide
            'Head, Sill, LeftSide, RightSide
            'Head, Sill, LeftSide, RightSide
            'Head, Sill, LeftSide, RightSide
            Select Case strOrientaion
            ' Head and sill get 2.515625 and sides 0.046875 (3/64), the same for every
            ' orientation.
            Case "Head", "Sill", "LeftSide", "RightSide"
                oCompSettings.SillO = 2.515625
                oCompSettings.HeadO = 2.515625
                oCompSettings.LeftSideO = 0.046875
                oCompSettings.RightSideO = 0.046875
            End Select
        Case "B0030", "BU030"
            dW = 2.277
            uMatLeft = ConstructionType.LapSideThrough
            uMatRight = ConstructionType.LapSideThrough
            'Head, Sill, LeftSide, RightSide
            'Head, Sill, LeftSide, RightSide
            'Head, Sill, LeftSide, RightSide
            'Head, Sill, LeftSide, RightSide
            Select Case strOrientaion
            ' A Sill part sets no offsets for B0030/BU030.
            Case "Head", "LeftSide", "RightSide"
                oCompSettings.SillO = 2.3635
                oCompSettings.HeadO = 2.3635
                oCompSettings.LeftSideO = 1.752
                oCompSettings.RightSideO = 1.752
            End Select
        Case "B0031", "BU031"
            dW = 2.277
            uMatLeft = ConstructionType.LapSideThrough
            uMatRight = ConstructionType.LapSideThrough
            'Head, Sill, LeftSide, RightSide
            'Head, Sill, LeftSide, RightSide
            'Head, Sill, LeftSide, RightSide
            'Head, Sill, LeftSide, RightSide
            Select Case strOrientaion
            ' Only a Sill part sets offsets for B0031/BU031, and then only the side offsets.
            Case "Sill"
                oCompSettings.LeftSideO = 1.671875
                oCompSettings.RightSideO = 1.671875
            End Select

        End Select

        ' Only fall-through profiles and unlisted profiles reach this point. So the caller sees
        ' False exactly when the settings came from the T width and corner types below rather than
        ' from a full CreatePartGeoBOM_GetCompSettings call.
        bIsNewGeoGeom = False

        ' Only the T field of the side named by strOrientaion receives dW; the other three T
        ' fields keep whatever CompSettings starts with. An orientation other than these four
        ' names sets no T field at all.
        Select Case strOrientaion
        Case "Head"
            oCompSettings.HeadT = dW
        Case "Sill"
            oCompSettings.SillT = dW
        Case "LeftSide"
            oCompSettings.LeftSideT = dW
        Case "RightSide"
            oCompSettings.RightSideT = dW
        End Select

        ' uMatLeft drives RectHead and uMatRight drives RectSill. The match is on the enum name,
        ' so any ConstructionType not listed falls back to Miter.
        Select Case uMatLeft.ToString
        Case "LapHeadThrough"
            oCompSettings.RectHead = ConstructionType.LapHeadThrough
        Case "LapSillThrough"
            oCompSettings.RectHead = ConstructionType.LapSillThrough
        Case "LapSideThrough"
            oCompSettings.RectHead = ConstructionType.LapSideThrough
        Case "Miter"
            oCompSettings.RectHead = ConstructionType.Miter
        Case Else
            oCompSettings.RectHead = ConstructionType.Miter
        End Select
        Select Case uMatRight.ToString
        Case "LapHeadThrough"
            oCompSettings.RectSill = ConstructionType.LapHeadThrough
        Case "LapSillThrough"
            oCompSettings.RectSill = ConstructionType.LapSillThrough
        Case "LapSideThrough"
            oCompSettings.RectSill = ConstructionType.LapSideThrough
        Case "Miter"
            oCompSettings.RectSill = ConstructionType.Miter
        Case Else
            oCompSettings.RectSill = ConstructionType.Miter
        End Select

        'Arched Windows
        If bGA Then
            If strOrientaion = "Head" Then
                oCompSettings.RectHead = ConstructionType.Miter
                oCompSettings.RectSill = ConstructionType.Miter
            ElseIf strOrientaion = "LeftSide" Or strOrientaion = "RightSide" Then
                oCompSettings.RectHead = ConstructionType.Miter
            End If

        End If

        Return oCompSettings
    End Function
End Class
