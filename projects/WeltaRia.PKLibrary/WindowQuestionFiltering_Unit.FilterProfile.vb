' Chooses a fixed profile code for a transom or picture unit from the unit's other answers. When a
' code is found, it writes the code into the Profile question, shows the question and locks it at
' unit level. The routine reads the unit's current back-end answers and product-line flags once,
' then walks a nested decision tree: the kind of unit first, then the product line, then the
' model, operation and frame type. A final pass swaps the DH134 code when the unit is mulled to a
' radius unit, and only a non-empty result touches the question. No state is kept between calls;
' each call works only from the window passed in.
Option Strict Off
Option Explicit On

Imports System
Imports WeltaRia
Imports WeltaRia.UIObject
Imports WeltaRia.User
Imports System.Windows.Forms

Partial Public Class WindowQuestionFiltering_Unit
    Inherits WeltaRia.VSAPKLibrary


#Region "unit level question filtering"
    ''' <summary>
    ''' Profile is changed in place through its properties; the routine returns nothing and does not
    ''' report its choice to the caller.
    ''' </summary>
    Private Sub FilterProfile(ByVal SourceWindow As AWindow, ByRef Profile As Question)
        ' With no Profile question on the unit there is nothing to set, so no answers are read.
        If Profile Is Nothing Then Exit Sub
        ' Stand-alone wood part components are skipped here, even when the transom check below
        ' would let them through.
        If CSSharedFunctions.CC_IsStandAloneComponentPartsWoodPart(SourceWindow) Then Exit Sub
        ' Everything below runs only when this check allows transom profiles; otherwise the
        ' Profile question keeps its current visibility, value and lock.
        If CSSharedFunctions.CC_RunTransomProfiles(SourceWindow) Then
            Dim Model As String
            Dim Vintage As String
            Dim FrameType As String
            Dim SashMat As String
            Dim Operation As String
            Dim PanelThickness As String
            Dim FrameThickness As String
            Dim isUltra As Boolean
            Dim IsRadiusHead As Boolean
            Dim IsHeritage As Boolean
            Dim IsVistaLux As Boolean
            Dim IsClassic As Boolean
            Dim IsComplementaryProduct As Boolean
            Dim IsBeingMulledToARadiusUnit As String

            ' Stays empty unless a branch below matches. An empty value means the question is not
            ' touched, so any combination not listed leaves Profile as it was.
            Dim strFilter As String = ""

            ' Each answer is read from the "Unit" question group with an empty default. A missing
            ' answer therefore compares unequal to every literal below and falls through its
            ' branch without setting a code.
            Model = CommonConstants.GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Model", True, "")
            Vintage = CommonConstants.GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Vintage", True, "")
            FrameType = CommonConstants.GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Frame Type", True, "")
            SashMat = CommonConstants.GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Sash Material", True, "")
            Operation = CommonConstants.GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Operation", True, "")
            PanelThickness = CommonConstants.GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Panel Thickness", True, "")
            FrameThickness = CommonConstants.GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Frame Thickness", True, "")
            ' Compared only to "Yes" in the final pass; any other answer, including empty, leaves
            ' the chosen code unchanged.
            IsBeingMulledToARadiusUnit = CommonConstants.GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Unit being mulled to a Radius Unit", True, "")
            ' The product-line flags are computed once here and reused by every branch. When more
            ' than one is true, the order of the tests below decides: Ultra first, then Heritage
            ' or Classic, then Vista Lux.
            isUltra = CSSharedFunctions.CC_IsUltra(SourceWindow)
            IsHeritage = CSSharedFunctions.CC_IsHeritage(SourceWindow)
            IsClassic = CSSharedFunctions.CC_IsClassic(SourceWindow)
            IsVistaLux = CSSharedFunctions.CC_IsVistaLuxe(SourceWindow)
            IsRadiusHead = CSSharedFunctions.CC_IsRadiusHead(SourceWindow)
            IsComplementaryProduct = CSSharedFunctions.CC_IsComplementaryProducts(SourceWindow)


            ' The unit kinds are tested in this order and only the first match is used, so a
            ' window that passes more than one of these checks is handled by the earliest branch.
            If CSSharedFunctions.CC_IsSlidingDoorTransom(SourceWindow) Then
                If isUltra Then
                    ' For Ultra only the sliding door profile itself depends on radius head; the
                    ' crank out and push out matches below ignore it.
                    If Model = "Match Sliding Door Profile" Then
                        If Not IsRadiusHead Then
                            strFilter = "USPSS" 'ultra sliding door transom profile
                        Else
                            strFilter = "URSPSS"
                        End If
                    ElseIf Model = "Match Crank Out Profile" Or Model = "Complementary Forgent - Wood" Then
                        ' This test must stay ahead of the plain Sash Set case. A Sash Set unit
                        ' with Vintage "#106" gets UCSS here; if the order were swapped it would
                        ' get UCSS706. Frame types other than the four listed leave the filter
                        ' empty.
                        If FrameType = "Sash Set" And (Vintage = "#106" Or Vintage.Contains("Pre-#106") Or Vintage = "Lock Box") Then
                            strFilter = "UCSS"
                        ElseIf FrameType = "Sash Set" Then
                            strFilter = "UCSS706"
                        ElseIf FrameType = "Direct Set" Then
                            strFilter = "UCDS706"
                        ElseIf FrameType = "OGEE Direct Set" Then
                            strFilter = "UODS706"
                        ElseIf FrameType = "Beveled Direct Set" Then
                            strFilter = "UCBDS706"
                        End If
                    ElseIf Model = "Match Push Out Profile" Then
                        If FrameType = "Direct Set" Then
                            strFilter = "UCDS706"
                        ElseIf FrameType = "OGEE Direct Set" Then
                            strFilter = "UODS706"
                        ElseIf FrameType = "Beveled Direct Set" Then
                            strFilter = "UCBDS706"
                        Else
                            strFilter = "UCSSPO706"
                        End If

                    ElseIf Model = "Match EP Push Out Profile" Then
                        If FrameType = "Beveled Direct Set" Then
                            strFilter = "UEPCBDS706"
                        Else
                            strFilter = "UCSSEPPO706"
                        End If
                    ElseIf Model = "Match XL Crank Out Profile" Then
                        If FrameType = "Beveled Direct Set" Then
                            strFilter = "UXLCBDS706"
                        Else
                            strFilter = "UCSSXL706"
                        End If
                    ElseIf Model = "Match EP Crank Out Profile" Then
                        If FrameType = "Beveled Direct Set" Then
                            strFilter = "UEPCBDS706"
                        Else
                            strFilter = "UCSSEP706"
                        End If
                    End If

                ElseIf IsHeritage Or IsClassic Then
                    If Model = "Match Sliding Door Profile" Then
                        ' Heritage is tested before radius head, so a Heritage radius unit still
                        ' gets SPSS. Only a Classic radius unit reaches 134SS-107, and a Classic
                        ' non-radius unit falls to SPSS.
                        If IsHeritage Then
                            strFilter = "SPSS"
                        ElseIf IsRadiusHead Then
                            strFilter = "134SS-107"
                        Else
                            strFilter = "SPSS"
                        End If
                    ElseIf Model = "Match Crank Out Profile" Then
                        ' A crank out match with any frame type other than Sash Set or Direct Set
                        ' leaves the filter empty, while push out gets CSSPO regardless of frame
                        ' type.
                        If FrameType = "Sash Set" Then
                            strFilter = "CSS"
                        ElseIf FrameType = "Direct Set" Then
                            strFilter = "CDS"
                        End If
                    ElseIf Model = "Match Push Out Profile" Then
                        strFilter = "CSSPO"
                    End If
                ElseIf IsVistaLux Then
                    If Model = "Match Sliding Door Profile" Then
                        If Not IsRadiusHead Then
                            strFilter = "VLSPSS"
                        Else
                            strFilter = "VLRSPSS"
                        End If
                    ElseIf Model = "Match Crank Out Profile" Then
                        If FrameType = "Sash Set" Then
                            strFilter = "UCSS706"
                        ElseIf FrameType = "Direct Set" Then
                            strFilter = "UCDS706"
                        ElseIf FrameType = "OGEE Direct Set" Then
                            strFilter = "UODS706"
                        ElseIf FrameType = "Beveled Direct Set" Then
                            strFilter = "UCBDS706"
                        End If
                    ElseIf Model = "Match Push Out Profile" Then
                        If FrameType = "Direct Set" Then
                            strFilter = "UCDS706"
                        ElseIf FrameType = "OGEE Direct Set" Then
                            strFilter = "UODS706"
                        ElseIf FrameType = "Beveled Direct Set" Then
                            strFilter = "UCBDS706"
                        Else
                            strFilter = "UCSSPO706"
                        End If

                    ElseIf Model = "Match EP Push Out Profile" Then
                        If FrameType = "Beveled Direct Set" Then
                            strFilter = "UEPCBDS706"
                        Else
                            strFilter = "UCSSEPPO706"
                        End If
                    ElseIf Model = "Match XL Crank Out Profile" Then
                        If FrameType = "Beveled Direct Set" Then
                            strFilter = "UXLCBDS706"
                        Else
                            strFilter = "UCSSXL706"
                        End If
                    ElseIf Model = "Match EP Crank Out Profile" Then
                        If FrameType = "Beveled Direct Set" Then
                            strFilter = "UEPCBDS706"
                        Else
                            strFilter = "UCSSEP706"
                        End If
                    End If

                End If

            ElseIf CSSharedFunctions.CC_IsSwingingDoorTransom(SourceWindow) Then
                If isUltra Then
                    If Operation = "Outswing" Then
                        If Model = "Match Outswing Door Profile" Then
                            If Not IsRadiusHead Then
                                strFilter = "UMDSS" 'ultra outswing door transom profile
                            Else
                                strFilter = "URMDSS"
                            End If
                        ElseIf Model = "Match Crank Out Profile" Or Model = "Complementary Forgent - Wood" Then
                            If FrameType = "Sash Set" And (Vintage = "#106" Or Vintage.Contains("Pre-#106") Or Vintage = "Lock Box") Then
                                strFilter = "UCSS"
                            ElseIf FrameType = "Sash Set" Then
                                strFilter = "UCSS706"
                            ElseIf FrameType = "Direct Set" Then
                                strFilter = "UCDS706"
                            ElseIf FrameType = "OGEE Direct Set" Then
                                strFilter = "UODS706"
                            ElseIf FrameType = "Beveled Direct Set" Then
                                strFilter = "UCBDS706"
                            End If
                        ElseIf Model = "Match Push Out Profile" Then
                            If FrameType = "Direct Set" Then
                                strFilter = "UCDS706"
                            ElseIf FrameType = "OGEE Direct Set" Then
                                strFilter = "UODS706"
                            ElseIf FrameType = "Beveled Direct Set" Then
                                strFilter = "UCBDS706"
                            Else
                                strFilter = "UCSSPO706"
                            End If
                        ElseIf Model = "Match EP Push Out Profile" Then
                            If FrameType = "Beveled Direct Set" Then
                                strFilter = "UEPCBDS706"
                            Else
                                strFilter = "UCSSEPPO706"
                            End If
                        ElseIf Model = "Match XL Crank Out Profile" Then
                            If FrameType = "Beveled Direct Set" Then
                                strFilter = "UXLCBDS706"
                            Else
                                strFilter = "UCSSXL706"
                            End If
                        ElseIf Model = "Match EP Crank Out Profile" Then
                            If FrameType = "Beveled Direct Set" Then
                                strFilter = "UEPCBDS706"
                            Else
                                strFilter = "UCSSEP706"
                            End If
                        End If
                    ElseIf Operation = "Inswing" Then
                        ' For the traditional model the sash material decides the Sash Set code. A
                        ' Sash Set unit whose material is none of "Extruded", "Clad" or "Wood"
                        ' (for example empty) gets no code.
                        If Model = "Match Traditional Profile" Then
                            If FrameType = "Direct Set" Then
                                strFilter = "UDHDS" 'ultra inswing door transom traditional profile
                            ElseIf FrameType = "Sash Set" And SashMat = "Extruded" Then
                                strFilter = "URDHSS"
                            ElseIf FrameType = "Sash Set" And (SashMat = "Clad" Or SashMat = "Wood") Then
                                strFilter = "UDH134"
                            End If
                        ElseIf Model = "Match Inswing Door Profile" Then
                            If Not IsRadiusHead Then
                                ' The doubled quote is VB's escape, so the literal is 2 1/4
                                ' followed by an inch mark. A match on either the panel or the
                                ' frame thickness selects the 214 code; for example, an empty
                                ' panel thickness with frame "2 1/4""" still gives UID214.
                                If PanelThickness = "2 1/4""" Or FrameThickness = "2 1/4""" Then
                                    strFilter = "UID214" 'ultra inswing door transom climate control profile
                                Else
                                    strFilter = "UID134" 'ultra inswing door transom climate control profile
                                End If
                            Else
                                If PanelThickness = "2 1/4""" Or FrameThickness = "2 1/4""" Then
                                    strFilter = "URID214"
                                Else
                                    strFilter = "URID134"
                                End If
                            End If
                        ElseIf Model = "Match Crank Out Profile" Or Model = "Complementary Forgent - Wood" Then
                            If FrameType = "Sash Set" And (Vintage = "#106" Or Vintage.Contains("Pre-#106") Or Vintage = "Lock Box") Then
                                strFilter = "UCSS"
                            ElseIf FrameType = "Sash Set" Then
                                strFilter = "UCSS706"
                            ElseIf FrameType = "Direct Set" Then
                                strFilter = "UCDS706"
                            ElseIf FrameType = "OGEE Direct Set" Then
                                strFilter = "UODS706"
                            ElseIf FrameType = "Beveled Direct Set" Then
                                strFilter = "UCBDS706"
                            End If
                        ElseIf Model = "Match Push Out Profile" Then
                            If FrameType = "Direct Set" Then
                                strFilter = "UCDS706"
                            ElseIf FrameType = "OGEE Direct Set" Then
                                strFilter = "UODS706"
                            ElseIf FrameType = "Beveled Direct Set" Then
                                strFilter = "UCBDS706"
                            Else
                                strFilter = "UCSSPO706"
                            End If
                        ElseIf Model = "Match EP Push Out Profile" Then
                            If FrameType = "Beveled Direct Set" Then
                                strFilter = "UEPCBDS706"
                            Else
                                strFilter = "UCSSEPPO706"
                            End If
                        ElseIf Model = "Match XL Crank Out Profile" Then
                            If FrameType = "Beveled Direct Set" Then
                                strFilter = "UXLCBDS706"
                            Else
                                strFilter = "UCSSXL706"
                            End If
                        ElseIf Model = "Match EP Crank Out Profile" Then
                            If FrameType = "Beveled Direct Set" Then
                                strFilter = "UEPCBDS706"
                            Else
                                strFilter = "UCSSEP706"
                            End If
                        End If
                    End If
                ElseIf IsHeritage Or IsClassic Then
                    If Operation = "Outswing" Then
                        If Model = "Match Outswing Door Profile" Then
                            strFilter = "MDSS"
                        ElseIf Model = "Match Crank Out Profile" Then
                            If FrameType = "Sash Set" Then
                                strFilter = "CSS"
                            ElseIf FrameType = "Direct Set" Then
                                strFilter = "CDS"
                            End If
                        ElseIf Model = "Match Push Out Profile" Then
                            strFilter = "CSSPO"
                        End If
                    ElseIf Operation = "Inswing" Then
                        If Model = "Match Traditional Profile" Then
                            If FrameType = "Direct Set" Then
                                strFilter = "DHDS"
                            ElseIf FrameType = "Sash Set" Then
                                ' Radius head is tested before the product line. A non-radius Sash
                                ' Set unit gets DH134 for both lines, which the mull pass below
                                ' may still replace. A radius unit gets 134SS-107 when Classic and
                                ' 134SS otherwise; since this block is reached only for Heritage
                                ' or Classic, otherwise means Heritage.
                                If Not IsRadiusHead Then
                                    strFilter = "DH134"
                                ElseIf IsClassic Then
                                    strFilter = "134SS-107"
                                Else
                                    strFilter = "134SS"
                                End If

                            End If
                        ElseIf Model = "Match Crank Out Profile" Then
                            If FrameType = "Sash Set" Then
                                strFilter = "CSS"
                            ElseIf FrameType = "Direct Set" Then
                                strFilter = "CDS"
                            End If
                        ElseIf Model = "Match Push Out Profile" Then
                            strFilter = "CSSPO"
                        End If
                    End If
                ElseIf IsVistaLux Then
                    If IsComplementaryProduct Then
                        If Operation = "Outswing" Then
                            If Not IsRadiusHead Then
                                strFilter = "VLMDSS" 'vista lux outswing door transom profile
                            Else
                                strFilter = "VLRMDSS"
                            End If
                        ElseIf Operation = "Inswing" Then
                            ' Same thickness rule as the Ultra inswing match: either answer equal
                            ' to 2 1/4 inches selects the 214 code, otherwise the 134 code is
                            ' used.
                            If Not IsRadiusHead Then
                                If PanelThickness = "2 1/4""" Or FrameThickness = "2 1/4""" Then
                                    strFilter = "VLID214" 'vista lux inswing door transom climate control profile
                                Else
                                    strFilter = "VLID134" 'vista lux inswing door transom climate control profile
                                End If
                            Else
                                If PanelThickness = "2 1/4""" Or FrameThickness = "2 1/4""" Then
                                    strFilter = "VLRID214" 'vista lux inswing door transom climate control profile
                                Else
                                    strFilter = "VLRID134" 'vista lux inswing door transom climate control profile
                                End If
                            End If
                        End If
                    End If
                End If

            ElseIf CSSharedFunctions.CC_IsCasementAwningTransom(SourceWindow) Then
                If isUltra Then
                    If Model = "Match Crank Out Profile" Then
                        ' Beveled Direct Set is tested first here, but the frame types are
                        ' distinct literals, so only the two Sash Set tests depend on order: the
                        ' vintage case must precede the plain Sash Set case.
                        If FrameType = "Beveled Direct Set" Then
                            strFilter = "UCBDS706"
                        ElseIf FrameType = "Direct Set" Then
                            strFilter = "UCDS706"
                        ElseIf FrameType = "OGEE Direct Set" Then
                            strFilter = "UODS706"
                        ElseIf FrameType = "Sash Set" And (Vintage = "#106" Or Vintage.Contains("Pre-#106") Or Vintage = "Lock Box") Then
                            strFilter = "UCSS"
                        ElseIf FrameType = "Sash Set" Then
                            strFilter = "UCSS706"
                        End If
                    ElseIf Model = "Match Push Out Profile" Then
                        If FrameType = "Direct Set" Then
                            strFilter = "UCDS706"
                        ElseIf FrameType = "OGEE Direct Set" Then
                            strFilter = "UODS706"
                        ElseIf FrameType = "Beveled Direct Set" Then
                            strFilter = "UCBDS706"
                        Else
                            strFilter = "UCSSPO706"
                        End If
                    ElseIf Model = "Match EP Push Out Profile" Then
                        If FrameType = "Beveled Direct Set" Then
                            strFilter = "UEPCBDS706"
                        Else
                            strFilter = "UCSSEPPO706"
                        End If
                    ElseIf Model = "Match XL Crank Out Profile" Then
                        If FrameType = "Beveled Direct Set" Then
                            strFilter = "UXLCBDS706"
                        Else
                            strFilter = "UCSSXL706"
                        End If
                    ElseIf Model = "Match EP Crank Out Profile" Then
                        If FrameType = "Beveled Direct Set" Then
                            strFilter = "UEPCBDS706"
                        Else
                            strFilter = "UCSSEP706"
                        End If
                    End If
                ElseIf IsHeritage Then
                    If Model = "Match Crank Out Profile" Then
                        If FrameType = "Direct Set" Then
                            strFilter = "CDS"
                        ElseIf FrameType = "Sash Set" Then
                            strFilter = "CSS"
                        End If
                    ElseIf Model = "Match Push Out Profile" Then
                        If FrameType = "Sash Set" Then
                            strFilter = "CSSPO"
                        End If

                    End If
                ElseIf IsClassic Then
                    If Model = "Match Crank Out Profile" Then
                        If FrameType = "Direct Set" Then
                            strFilter = "CDS"
                        ElseIf FrameType = "Sash Set" Then
                            strFilter = "CSS"
                        End If
                    End If
                End If

            ElseIf CSSharedFunctions.CC_IsCasementAwningPicture(SourceWindow) Then
                If isUltra Then
                    If Model = "Match Crank Out Profile" Then
                        If FrameType = "Sash Set" And (Vintage = "#106" Or Vintage.Contains("Pre-#106") Or Vintage = "Lock Box") Then
                            strFilter = "UCSS"
                        ElseIf FrameType = "Sash Set" Then
                            strFilter = "UCSS706"
                        End If
                    ElseIf Model = "Match Push Out Profile" Then
                        If FrameType = "Sash Set" Then
                            strFilter = "UCSSPO706"
                        End If
                    ElseIf Model = "Match EP Crank Out Profile" Then
                        If FrameType = "Sash Set" Then
                            strFilter = "UCSSEP706"
                        End If
                    ElseIf Model = "Match EP Push Out Profile" Then
                        If FrameType = "Sash Set" Then
                            strFilter = "UCSSEPPO706"
                        End If
                    ElseIf Model = "Match XL Crank Out Profile" Then
                        If FrameType = "Sash Set" Then
                            strFilter = "UCSSXL706"
                        End If
                    End If
                ElseIf IsHeritage Then
                    If Model = "Match Crank Out Profile" Then
                        If FrameType = "Sash Set" Then
                            strFilter = "CSS"
                        End If
                    ElseIf Model = "Match Push Out Profile" Then
                        If FrameType = "Sash Set" Then
                            strFilter = "CSSPO"
                        End If

                    End If
                ElseIf IsClassic Then
                    If Model = "Match Crank Out Profile" Then
                        If FrameType = "Sash Set" Then
                            strFilter = "CSS"
                        End If
                    End If
                End If

            ElseIf CSSharedFunctions.CC_IsDoubleSingleHungTransom(SourceWindow) Then
                If isUltra Then
                    If Model = "Match Traditional Profile" Then
                        ' Unlike the inswing door traditional case, a Wood sash material is not
                        ' listed, so an Ultra Sash Set unit with "Wood" sash gets no code. Direct
                        ' Set gets UDHDS whatever the material.
                        If FrameType = "Sash Set" And SashMat = "Clad" Then
                            strFilter = "UDH134"
                        ElseIf FrameType = "Sash Set" And SashMat = "Extruded" Then
                            strFilter = "URDHSS"
                        ElseIf FrameType = "Direct Set" Then
                            strFilter = "UDHDS"
                        End If
                    ElseIf Model = "Match Sterling Profile" Or Model = "Match XL Sterling Profile" Then
                        If FrameType = "Sash Set" Then
                            strFilter = "URDHSS"
                        ElseIf FrameType = "Direct Set" Then
                            strFilter = "UDHDS"
                        End If
                    ElseIf Model = "Match Magnum Profile" Then
                        If FrameType = "Sash Set" Then
                            strFilter = "UMGSS"
                        End If
                    ElseIf Model = "Match Majesta Profile" Then
                        If FrameType = "Sash Set" Then
                            strFilter = "UMJSS"
                        ElseIf FrameType = "Direct Set" Then
                            strFilter = "UMJDS"
                        End If
                    End If
                ElseIf IsHeritage Then
                    If Model = "Match Traditional Profile" Or Model = "Match Sterling Profile" Or Model = "Match XL Sterling Profile" Then
                        ' Radius head splits only the Sash Set case. A non-radius Heritage unit
                        ' gets DH134, which the mull pass may later turn into 134SS, the same code
                        ' a radius unit gets directly.
                        If FrameType = "Sash Set" And Not IsRadiusHead Then
                            strFilter = "DH134"
                        ElseIf FrameType = "Sash Set" And IsRadiusHead Then
                            strFilter = "134SS"
                        ElseIf FrameType = "Direct Set" Then
                            strFilter = "DHDS"
                        End If
                    ElseIf Model = "Match Magnum Profile" Then
                        If FrameType = "Sash Set" Then
                            strFilter = "MGSS"
                        End If
                    ElseIf Model = "Match Majesta Profile" Then
                        If FrameType = "Sash Set" Then
                            strFilter = "MJSS"
                        ElseIf FrameType = "Direct Set" Then
                            strFilter = "MJDS"
                        End If
                    End If
                ElseIf IsClassic Then
                    If Model = "Match Traditional Profile" Or Model = "Match Sterling Profile" Or Model = "Match XL Sterling Profile" Then
                        ' Classic differs from Heritage only in its radius Sash Set code, and it
                        ' has no Magnum or Majesta matches.
                        If FrameType = "Sash Set" And Not IsRadiusHead Then
                            strFilter = "DH134"
                        ElseIf FrameType = "Sash Set" And IsRadiusHead Then
                            strFilter = "134SS-107"
                        ElseIf FrameType = "Direct Set" Then
                            strFilter = "DHDS"
                        End If
                    End If
                End If

            End If

            ' Runs after every branch and changes only an exact DH134; Ultra's UDH134 and every
            ' other code pass through unchanged. For example, a Classic double hung transom with
            ' the traditional model, Sash Set and no radius head gets DH134 above; with this
            ' answer "Yes" it ends as 134SS-107.
            If IsBeingMulledToARadiusUnit = "Yes" Then
                If IsHeritage Then
                    If strFilter = "DH134" Then strFilter = "134SS"
                ElseIf IsClassic Then
                    If strFilter = "DH134" Then strFilter = "134SS-107"
                End If
            End If


            ' The question is updated only when a code was chosen, and nothing in this routine
            ' clears or unlocks it. A unit whose answers no longer match keeps whatever state an
            ' earlier call left.
            If strFilter <> "" Then
                Profile.Visible = True
                Profile.CurrentStringValue = strFilter
                ' The value is written first, then the question is locked and marked with the
                ' unit-level lock kind.
                Profile.Locked = True
                Profile.CommonLocked = CommonLock.UnitLock
            End If
        End If
    End Sub

#End Region

End Class
