' Decides pricing categories for a configured Window, with every function returning a Boolean and
' returning False when the window is Nothing. They read back-end answers through
' GetQuestionCurrentBackEndValue, call dimensions and grille settings, and most first climb
' ParentWindow to the top-level window. The checks nest: CC_ExtPrice calls CC_GeoPrice, which
' calls CC_StdVinylGeo and CC_IsStandardKlearVue. Because the shared functions hold no state, they
' can be called in any order.
Imports WeltaRia.Interface
Imports WeltaRia.CommonLibrary
Imports WeltaRia.ClassLibrary
Imports WeltaRia.User

Partial Public Class CSSharedFunctions
    Inherits VSAPKLibrary

#Region "Pricing Category Functions"
    'This function checks if the exterior frame finish is equal to the exterior sash finish.
    Public Shared Function CC_ExtFrameFinishEqualsExtSashFinish(ByVal oWindow As Window) As Boolean
        If Not oWindow Is Nothing Then
            Dim sSpeExtFrameFin As String = GetQuestionCurrentBackEndValue(oWindow, "Species-Finish-Color", "Exterior Frame Finish", True, "")
            Dim sSpeExtSashFin As String = GetQuestionCurrentBackEndValue(oWindow, "Species-Finish-Color", "Exterior Sash Finish", True, "")

            ' The result is False only when both finishes are non-blank and differ; two blanks
            ' compare equal, and one blank with one set value also counts as a match. For example,
            ' "Painted" against "" gives True, while "Painted" against "Stained" gives False.
            If (sSpeExtFrameFin = sSpeExtSashFin) Or (sSpeExtSashFin = "" And sSpeExtFrameFin <> "") Or (sSpeExtSashFin <> "" And sSpeExtFrameFin = "") Then
                Return True
            End If
        End If
        Return False
    End Function

    'This function checks if the window is a standard vinyl unit with a 2-0 call width and call height.
    Public Shared Function CC_StdVinylGeo(ByVal oWindow As Window) As Boolean
        If Not oWindow Is Nothing Then
            Dim oWind As Window = oWindow
            ' Climb to the top-level window, because CC_IsVinyl is asked about the whole unit. The
            ' call dimensions and Shape below are still read from the window that was passed in.
            While Not oWind.ParentWindow Is Nothing
                oWind = oWind.ParentWindow
            End While
            Dim oCallWidthDim As Dimension
            Dim oCallHeightDim As Dimension
            oCallWidthDim = oWindow.Dimensions.Item("Call Width")
            oCallHeightDim = oWindow.Dimensions.Item("Call Height")

            Dim sCallwidth As String = ""
            Dim sCallheight As String = ""
            ' A missing answer leaves the text as "", which can never contain "2-0", so the result
            ' is False.
            If Not oCallWidthDim.CurrentAnswer Is Nothing Then sCallwidth = oCallWidthDim.CurrentAnswer.ToString
            If Not oCallHeightDim.CurrentAnswer Is Nothing Then sCallheight = oCallHeightDim.CurrentAnswer.ToString

            ' The size test is a substring match, so "2-0" anywhere in the call width or height
            ' text satisfies it. Because these operands are joined with And rather than AndAlso,
            ' CC_IsVinyl is called even when the later tests would fail.
            If CC_IsVinyl(oWind) And (oWindow.Shape = WindowTypes.STDVINYL) And sCallwidth.Contains("2-0") And sCallheight.Contains("2-0") Then
                Return True
            End If
        End If
        Return False
    End Function

    ''' <summary>
    ''' Returns True for a vinyl-shaped vinyl unit that is neither CSAW venting nor the 2-0 by 2-0
    ''' standard vinyl size. It also returns True for a Klear Vue unit that is not a standard Klear
    ''' Vue. All checks run on the top-level window.
    ''' </summary>
    Public Shared Function CC_GeoPrice(ByVal oWindow As Window) As Boolean
        If Not oWindow Is Nothing Then
            Dim oWind As Window = oWindow
            Dim bIsCnL1JamForGrdInStm As Boolean
            Dim bIsKlrVuPr As Boolean
            Dim bIsKlrVuSt As Boolean
            Dim bIsStdVnl As Boolean
            Dim bIsStdVnlGeo As Boolean
            Dim bIsVnl As Boolean
            While Not oWind.ParentWindow Is Nothing
                oWind = oWind.ParentWindow
            End While
            bIsVnl = False
            bIsStdVnlGeo = False
            bIsCnL1JamForGrdInStm = False
            bIsKlrVuPr = False
            bIsKlrVuSt = False
            Dim sHingeing As String = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Hinging", True, "")
            Dim GeneralWinType As GeneralShapeTypes
            ' The general shape of the root window's Shape must be VINYL; this is separate from
            ' the CC_IsVinyl test below, and both must hold.
            GeneralWinType = SharedLibrary.GetGeneralShape(oWind.Shape)
            bIsStdVnl = (GeneralWinType = GeneralShapeTypes.VINYL)
            If CC_IsVinyl(oWind) Then bIsVnl = True
            ' oWind is already the root here, so CC_StdVinylGeo's own parent walk does nothing
            ' extra.
            If CC_StdVinylGeo(oWind) Then bIsStdVnlGeo = True
            If CC_IsAnyCSAWVenting(oWind) Then bIsCnL1JamForGrdInStm = True
            If CC_IsKlearVue(oWind) Then bIsKlrVuPr = True
            If CC_IsStandardKlearVue(oWind) Then bIsKlrVuSt = True
            ' The vinyl branch is tested first, and the Klear Vue branch is reached only when it
            ' fails; either branch alone yields True.
            If bIsStdVnl And bIsVnl And Not bIsCnL1JamForGrdInStm And Not bIsStdVnlGeo Then
                Return True
            ElseIf bIsKlrVuPr And Not bIsKlrVuSt Then
                Return True
            End If
        End If
        Return False
    End Function

    'This function is actually responsible for the pricing of prices by species.
    Public Shared Function CC_ExtPrice(ByVal oWindow As Window) As Boolean
        If Not oWindow Is Nothing Then
            Dim oWind As Window
            oWind = oWindow
            ' Finish, colour, species and unit answers are read from the root window. SeriesName
            ' and Grilleapp, however, come from the window that was passed in.
            While Not oWind.ParentWindow Is Nothing
                oWind = oWind.ParentWindow
            End While

            Dim bOK As Boolean
            bOK = False
            Dim bIsRndTp, bIsCasTrnPic, bIsDblSnlHngTrn, bIsSwnDorTrn, bIsSldDorTrn, bIsCasPrd, bIsShKit, bIsStdSPr, bIsRad1, bIsDr, bIsCompUnit, bIsLsSh1 As Boolean
            Dim oGrilleApp As AGrilleApp
            Dim sFrmExtFin As String = GetQuestionCurrentBackEndValue(oWind, "Species-Finish-Color", "Exterior Frame Finish", True, "")
            Dim sSashExtFin As String = GetQuestionCurrentBackEndValue(oWind, "Species-Finish-Color", "Exterior Sash Finish", True, "")
            Dim sCasExtFin As String = GetQuestionCurrentBackEndValue(oWind, "Species-Finish-Color", "Exterior Casing Finish", True, "")
            Dim sSashMaterial As String = GetQuestionCurrentBackEndValue(oWind, "Unit", "Sash Material", True, "")
            Dim sModel As String = GetQuestionCurrentBackEndValue(oWind, "Unit", "Model", True, "")
            Dim sSeriesChgCol As String = GetQuestionCurrentBackEndValue(oWind, "Species-Finish-Color", "Change Species", True, "")
            Dim sSpeciesChgCol As String = GetQuestionCurrentBackEndValue(oWind, "Species-Finish-Color", "Change Frame Species", True, "")
            Dim sSpeciesCol As String = GetQuestionCurrentBackEndValue(oWind, "Species-Finish-Color", "Species", True, "")
            Dim sFrameSpcCol As String = GetQuestionCurrentBackEndValue(oWind, "Species-Finish-Color", "Frame Species", True, "")
            Dim sSashSpcCol As String = GetQuestionCurrentBackEndValue(oWind, "Species-Finish-Color", "Sash Species", True, "")
            Dim sExtFinTyp As String = GetQuestionCurrentBackEndValue(oWind, "Species-Finish-Color", "Exterior Finish Type", True, "")
            oGrilleApp = oWindow.Grilleapp
            Dim sExtColCol As String = GetQuestionCurrentBackEndValue(oWind, "Species-Finish-Color", "Exterior Color", True, "")
            Dim sSashExtColCol As String = GetQuestionCurrentBackEndValue(oWind, "Species-Finish-Color", "Exterior Sash Color", True, "")
            Dim sFramExtColCol As String = GetQuestionCurrentBackEndValue(oWind, "Species-Finish-Color", "Exterior Frame Color", True, "")
            Dim sFrameTyp As String = GetQuestionCurrentBackEndValue(oWind, "Unit", "Frame Type", True, "")

            bIsRndTp = CC_IsStandardRoundTop(oWind)
            bIsCasTrnPic = CC_IsCasementTransomPicture(oWind)
            bIsDblSnlHngTrn = CC_IsDoubleSingleHungTransom(oWind)
            bIsSwnDorTrn = CC_IsSwingingDoorTransom(oWind)
            bIsSldDorTrn = CC_IsSlidingDoorTransom(oWind)
            bIsCasPrd = CC_IsCasementProduct(oWind)
            bIsShKit = CC_IsSashKit(oWind)
            bIsStdSPr = CC_GeoPrice(oWind)
            bIsRad1 = CC_IsRadiusHead(oWind)
            bIsDr = CC_IsDoor(oWind)
            bIsCompUnit = CC_IsCompleteUnit(oWind)
            bIsLsSh1 = CC_IsLooseSash(oWind)

            ' Blank frame or sash finishes fall back to the general Exterior Finish Type, and
            ' blank colours fall back to Exterior Color. Every rule below therefore sees these
            ' filled-in values.
            If sFrmExtFin = "" Then sFrmExtFin = sExtFinTyp
            If sSashExtFin = "" Then sSashExtFin = sExtFinTyp

            If sFramExtColCol = "" Then sFramExtColCol = sExtColCol
            If sSashExtColCol = "" Then sSashExtColCol = sExtColCol

            ' The rules below run in sequence, each setting bOK to True or False, so the last rule
            ' that matches decides the result. The first rule turns on pricing for any of four
            ' cases: Heritage not finished in Primed Latex, a wood sash not finished in Primed
            ' Latex outside the Ultra Series, an anodized Ultra Series unit, or a Classic Series
            ' radius head that is not a standard round top and is one of the listed transom or
            ' casement cases.
            If (oWindow.SeriesName = "Heritage Series" And sFrmExtFin <> "Primed Latex") _
                   Or (sSashMaterial = "Wood" And sSashExtFin <> "Primed Latex" And oWindow.SeriesName <> "Ultra Series") _
                   Or (oWindow.SeriesName = "Ultra Series" And sFrmExtFin = "Anodized") _
                   Or (oWindow.SeriesName = "Classic Series" And bIsRad1 And Not bIsRndTp And (bIsCasTrnPic Or bIsDblSnlHngTrn Or bIsSwnDorTrn Or bIsSldDorTrn Or (bIsStdSPr And bIsCasPrd))) Then
                bOK = True
            End If
            ' This Heritage rule applies when Change Species is none of the three listed values,
            ' at least one species answer is not Pine, and at least one of frame or sash finish is
            ' not Unfinished.
            If (oWindow.SeriesName = "Heritage Series" And (sSeriesChgCol <> "Visible Interior and Exterior" And sSeriesChgCol <> "Visible Interior" And sSeriesChgCol <> "Specify") And (sSpeciesCol <> "Pine" Or sFrameSpcCol <> "Pine" Or sSashMaterial <> "Pine") And (sFrmExtFin <> "Unfinished" Or sSashExtFin <> "Unfinished")) Then
                bOK = True
            End If
            ' And binds tighter than Or here, so the condition reads as (a 70% Fluoropolymer
            ' finish with either colour giving "True" from attribute lookup "448") or any Mica 70%
            ' Fluoropolymer finish. The Mica case needs no lookup.
            If (sFrmExtFin = "70% Fluoropolymer" Or sSashExtFin = "70% Fluoropolymer") And (CommonConstants.PK_LookupAttribute(oWindow, "448", sSashExtColCol, "-", "-") = "True" Or CommonConstants.PK_LookupAttribute(oWindow, "448", sFramExtColCol, "-", "-") = "True") Or (sFrmExtFin = "Mica 70% Fluoropolymer" Or sSashExtFin = "Mica 70% Fluoropolymer") Then
                bOK = True
            End If
            ' By precedence, the inner test reads: Exterior Finish Type is Unfinished, or the sash
            ' is Unfinished on a non-door, or the frame is Unfinished with a Direct Set frame
            ' type. When it holds for a non-Pine Heritage unit with a visible or specified species
            ' change, pricing is switched off.
            If (oWindow.SeriesName = "Heritage Series" And ((sSeriesChgCol = "Visible Interior and Exterior" Or sSeriesChgCol = "Specify") And (sSpeciesCol <> "Pine" And (sExtFinTyp = "Unfinished" Or sSashExtFin = "Unfinished" And Not bIsDr Or sFrmExtFin = "Unfinished" And sFrameTyp = "Direct Set")))) Then
                bOK = False
            End If
            ' Primed Latex as the Exterior Finish Type turns pricing back on for the same Heritage
            ' species-change case.
            If (oWindow.SeriesName = "Heritage Series" And ((sSeriesChgCol = "Visible Interior and Exterior" Or sSeriesChgCol = "Specify") And (sSpeciesCol <> "Pine" And sExtFinTyp = "Primed Latex"))) Then
                bOK = True
            End If
            ' This switches pricing off again for non-doors whose Exterior Finish Type is
            ' Unfinished, and for doors whose frame and sash are both Unfinished.
            If (oWindow.SeriesName = "Heritage Series" And (sSeriesChgCol = "Visible Interior and Exterior" Or sSeriesChgCol = "Specify") And sSpeciesCol <> "Pine" And (sExtFinTyp = "Unfinished" And Not bIsDr Or sFrmExtFin = "Unfinished" And sSashExtFin = "Unfinished" And bIsDr)) Then
                bOK = False
            End If
            If (bIsShKit And (oWindow.SeriesName = "Ultra Series" Or oWindow.SeriesName = "Classic Series") And oGrilleApp.DisplayName = "True Divided Lite") Then
                bOK = True
            End If

            ' Because sSashExtFin may have been filled from the Exterior Finish Type above, a
            ' fiberglass sash can qualify through the general finish alone.
            If (sSashMaterial = "Fiberglass" And sSashExtFin <> "Unfinished" And sSashExtFin <> "") Then
                bOK = True
            End If
            If (bIsDr And (oWindow.SeriesName = "Ultra Series" And sSashMaterial = "Wood") And (bIsCompUnit Or bIsLsSh1)) Then
                bOK = True
            End If
            If (oWindow.SeriesName = "Classic Series" And bIsRndTp And sFrameTyp = "Direct Set") Then
                bOK = True
            End If
            ' An anodized finish on any of frame, sash or casing turns pricing on, overriding
            ' every earlier False.
            If sFrmExtFin = "Anodized" Or sSashExtFin = "Anodized" Or sCasExtFin = "Anodized" Then
                bOK = True
            End If
            ' A Heritage Craftsman unit with a visible species change, a non-Pine sash, and
            ' unfinished frame and sash is excluded.
            If oWindow.SeriesName = "Heritage Series" And sModel = "Craftsman" And sSpeciesChgCol = "Visible Interior and Exterior" And sSashSpcCol <> "Pine" And sFrmExtFin = "Unfinished" And sSashExtFin = "Unfinished" Then
                bOK = False
            End If
            ' As the final rule, Solid Copper on frame or sash always ends in False, whatever
            ' matched before.
            If sFrmExtFin = "Solid Copper" Or sSashExtFin = "Solid Copper" Then
                bOK = False
            End If
            Return bOK
        End If

        Return False
    End Function

    'This function will check if a window is a standard Klear Vue.
    Public Shared Function CC_IsStandardKlearVue(ByVal oWindow As Window) As Boolean
        If Not oWindow Is Nothing Then
            Dim oCallWidthDim As Dimension
            Dim oCallHeightDim As Dimension
            Dim sCallwidth As String = ""
            Dim sCallheight As String = ""
            oCallWidthDim = oWindow.Dimensions.Item("Call Width")
            oCallHeightDim = oWindow.Dimensions.Item("Call Height")

            Dim nLites As Single
            Dim nIntGrid As Single
            Dim sIntGridPattern As String
            Dim sGridPattern As String
            Dim sGrillType As String
            sGrillType = " "
            sGridPattern = " "

            '--- Grille ---
            Dim oWindow1 As Object = oWindow
            Dim oWindow2 As Window = oWindow1
            ' The grille application code is mapped to a name: 0 None, 5 Wood Removable Grille, 15
            ' PDL, 10 GIA and 20 TDL. Any other code leaves sGrillType as " ", which matches no
            ' branch below and so gives False.
            If oWindow2.Grilleapp.GAI = 0 Then
                sGrillType = "None"
            ElseIf oWindow2.Grilleapp.GAI = 5 Then
                sGrillType = "Wood Removable Grille"
            ElseIf oWindow2.Grilleapp.GAI = 15 Then
                sGrillType = "PDL"
            ElseIf oWindow2.Grilleapp.GAI = 10 Then
                sGrillType = "GIA"
            ElseIf oWindow2.Grilleapp.GAI = 20 Then
                sGrillType = "TDL"
            End If

            sIntGridPattern = " "
            ' Pattern codes 1 and 1301 count as Colonial; every other code, including an unset
            ' one, counts as Non-Colonial.
            If oWindow2.Grillepattern.GPI = 1 Or oWindow2.Grillepattern.GPI = 1301 Then
                sIntGridPattern = "Colonial"
            Else
                sIntGridPattern = "Non-Colonial"
            End If

            '--- Division Type ---
            If (sGrillType = "GIA" And sIntGridPattern = "Colonial") Then
                ' Division type and grid counts are read from the first glass only, and only for a
                ' GIA grille with a Colonial pattern. Otherwise sGridPattern stays " ".
                If oWindow1.glass(0).Questions("Grille Division Type").CurrentAnswerBackendName = "Typical" Then
                    sGridPattern = "Standard"
                Else
                    sGridPattern = "Non-Standard"
                End If

                nLites = oWindow1.glass(0).Questions("Number Wide").CurrentFloatValue()

                nIntGrid = oWindow1.glass(0).Questions("Number High").CurrentFloatValue()
            End If

            Dim sNominalSize As String = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Nominal Size", False, "")

            '------------------------------------------------
            If Not oCallWidthDim Is Nothing AndAlso Not oCallHeightDim Is Nothing Then
                If Not oCallWidthDim.CurrentAnswer Is Nothing Then sCallwidth = oCallWidthDim.CurrentAnswer.ToString
                If Not oCallHeightDim.CurrentAnswer Is Nothing Then sCallheight = oCallHeightDim.CurrentAnswer.ToString

                'Must be Klear Vue
                If (sCallwidth.Contains("Klear-Vue") And sCallheight.Contains("Klear-Vue")) Then
                    'No Grille
                    If (sGrillType = "None") Then
                        Return True
                    End If

                    'GIA + COLONIAL
                    If (sGrillType = "GIA") And (sIntGridPattern = "Colonial") Then
                        '-- Obtain standard
                        If (sGridPattern = "Standard") Then
                            ' A Typical division type is standard whatever the lite counts are.
                            Return True
                        Else
                            nLites = oWindow1.glass(0).Questions("Number Wide").CurrentFloatValue()

                            nIntGrid = oWindow1.glass(0).Questions("Number High").CurrentFloatValue()

                            ' For a non-Typical colonial grid, the nominal size must match one of
                            ' these exact strings together with its required lite counts. Sizes
                            ' starting 2-, 3- or 4- need that many lites wide, and heights of 6-
                            ' or 7- need 5 or 6 high. For example, "3-2 (Klear-Vue)x7-11
                            ' (Klear-Vue)" passes with 3 wide and 6 high, but the same size with 5
                            ' high falls through to False.
                            If sNominalSize = "2-7 (Klear-Vue)x6-6 (Klear-Vue)" And (nLites = 2) And (nIntGrid = 5) Then Return True
                            If sNominalSize = "2-7 (Klear-Vue)x6-8 (Klear-Vue)" And (nLites = 2) And (nIntGrid = 5) Then Return True
                            If sNominalSize = "2-8 (Klear-Vue)x6-7 (Klear-Vue)" And (nLites = 2) And (nIntGrid = 5) Then Return True
                            If sNominalSize = "2-8 (Klear-Vue)x6-9 (Klear-Vue)" And (nLites = 2) And (nIntGrid = 5) Then Return True
                            If sNominalSize = "2-7 (Klear-Vue)x7-10 (Klear-Vue)" And (nLites = 2) And (nIntGrid = 6) Then Return True
                            If sNominalSize = "2-8 (Klear-Vue)x7-7 (Klear-Vue)" And (nLites = 2) And (nIntGrid = 6) Then Return True
                            If sNominalSize = "3-1 (Klear-Vue)x6-6 (Klear-Vue)" And (nLites = 3) And (nIntGrid = 5) Then Return True
                            If sNominalSize = "3-1 (Klear-Vue)x6-8 (Klear-Vue)" And (nLites = 3) And (nIntGrid = 5) Then Return True
                            If sNominalSize = "3-2 (Klear-Vue)x6-7 (Klear-Vue)" And (nLites = 3) And (nIntGrid = 5) Then Return True
                            If sNominalSize = "3-2 (Klear-Vue)x6-9 (Klear-Vue)" And (nLites = 3) And (nIntGrid = 5) Then Return True
                            If sNominalSize = "3-1 (Klear-Vue)x7-10 (Klear-Vue)" And (nLites = 3) And (nIntGrid = 6) Then Return True
                            If sNominalSize = "3-2 (Klear-Vue)x7-11 (Klear-Vue)" And (nLites = 3) And (nIntGrid = 6) Then Return True
                            If sNominalSize = "4-1 (Klear-Vue)x6-6 (Klear-Vue)" And (nLites = 4) And (nIntGrid = 5) Then Return True
                            If sNominalSize = "4-1 (Klear-Vue)x6-8 (Klear-Vue)" And (nLites = 4) And (nIntGrid = 5) Then Return True
                            If sNominalSize = "4-2 (Klear-Vue)x6-7 (Klear-Vue)" And (nLites = 4) And (nIntGrid = 5) Then Return True
                            If sNominalSize = "4-2 (Klear-Vue)x6-9 (Klear-Vue)" And (nLites = 4) And (nIntGrid = 5) Then Return True
                            If sNominalSize = "4-1 (Klear-Vue)x7-10 (Klear-Vue)" And (nLites = 4) And (nIntGrid = 6) Then Return True
                            If sNominalSize = "4-2 (Klear-Vue)x7-11 (Klear-Vue)" And (nLites = 4) And (nIntGrid = 6) Then Return True
                        End If
                    End If
                End If
            End If
        End If
        ' This point is reached by PDL, TDL, wood removable or non-colonial GIA grilles, by
        ' unlisted sizes, and by non-Klear-Vue call sizes.
        Return False
    End Function
#End Region

End Class
