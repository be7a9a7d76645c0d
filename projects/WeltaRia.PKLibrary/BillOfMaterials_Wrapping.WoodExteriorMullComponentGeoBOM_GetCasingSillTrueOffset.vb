' Works out the signed casing sill offset for one unit of a wood exterior mull wrapping. It reads
' answers from the unit's "Unit" question group and from the parent wrapping's "Casing-Jambs-Trim"
' group, and adds type flags from the CC_Is helpers. The series then picks a branch. VistaLuxe
' Collection units that are not complementary products use a door/floor-sill table keyed on swing
' and jamb depth. Ultra Series units and VistaLuxe complementary products use tables keyed on the
' product tree name, the sill and the sill nosing. Any combination that matches no branch returns
' 0.
Imports ZALDETIA.DataServices.ConstantsManager
Imports WeltaRia
Imports System.Math
Imports ZALDETIA.Services.PricingGlobal
Imports WeltaRia.VisualBasicHelperFunctions

Partial Public Class BillOfMaterials_Wrapping : Inherits VSAPKLibrary

#Region "WOWV Code"

    ''' <summary>
    ''' strWhichSide is read only in the VistaLuxe aluminum inswing case, where "Interior" picks the
    ''' interior table and any other value, including Nothing, picks the exterior one. oWindow is
    ''' passed ByRef but is never reassigned here.
    ''' </summary>
    Private Function WoodExteriorMullComponentGeoBOM_GetCasingSillTrueOffset(ByRef oWindow As AWindow, ByVal strWhichSide As String) As Single
        ' Starts at 0.0, so this value is returned for any other series, any unlisted product tree
        ' name and any sill text the tables below do not match.
        Dim sngCSTrueOffset As Single = 0.0
        Dim bIsDoubleHung As Boolean = CC_IsDoubleHung(oWindow)
        Dim bIsSingleHung As Boolean = CC_IsSingleHung(oWindow)
        Dim bIsDoubleSingleHungStudio As Boolean = CC_IsDoubleSingleHungStudio(oWindow)
        Dim bIsDoubleHungBay As Boolean = CC_IsDoubleHungBay(oWindow)
        Dim bIsSingleHungBay As Boolean = CC_IsSingleHungBay(oWindow)
        Dim bIsDoubleSlider As Boolean = CC_IsDoubleSlider(oWindow)
        Dim bIsTripleSlider As Boolean = CC_IsTripleSlider(oWindow)
        Dim bIsSingleSliding As Boolean = CC_IsSingleSliding(oWindow)
        Dim bIsDoubleSliding As Boolean = CC_IsDoubleSliding(oWindow)
        Dim bIsTripleSliding As Boolean = CC_IsTripleSliding(oWindow)
        Dim bIsQuadSliding As Boolean = CC_IsQuadSliding(oWindow)
        Dim bIsDoubleSingleHungTransom As Boolean = CC_IsDoubleSingleHungTransom(oWindow)
        Dim bIsSwingingDoorTransom As Boolean = CC_IsSwingingDoorTransom(oWindow)
        Dim bIsSlidingDoorTransom As Boolean = CC_IsSlidingDoorTransom(oWindow)
        Dim bIsInswingFrenchCasement As Boolean = CC_IsInswingFrenchCasement(oWindow)
        Dim bIsInswingCasement As Boolean = CC_IsInswingCasement(oWindow)
        Dim bIsExteriorDoor As Boolean = CC_IsExteriorDoor(oWindow)
        Dim bIsDirectSet As Boolean = CC_IsDirectSet(oWindow)
        Dim bIsRadiusHead As Boolean = CC_IsRadiusHead(oWindow)
        Dim bIsCPF As Boolean = CC_IsComplementaryProducts(oWindow)

        ' Back-end values are compared below as exact strings or substrings, so renamed option
        ' text falls through to whatever default the branch leaves.
        Dim strCasingOption As String = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Frame Type")
        Dim strSiteFramedOpeningStyle As String = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Frame Style")
        Dim strSidelites As String = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Sidelite Operation")
        Dim strModel As String = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Model")
        Dim strSwing As String = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Operation")
        Dim strUnitJambThickness As String = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Frame Thickness")
        Dim strProductTreeName As String = CustomString("ReturnProductTreeName", Nothing, oWindow)
        Dim strUnitProfile As String = WoodAddExtensionJambParts_GetUnitProfileWithPrefix(oWindow)
        ' Wrapping-level answers come from the parent wrapping, cast to VSAWrapping, not from the
        ' unit itself.
        Dim strSillNosing As String = GetQuestionCurrentBackEndValue(CType(oWindow.ParentWrapping, VSAWrapping), "Casing-Jambs-Trim", "Sill Nosing")
        Dim strDoorSill As String = GetQuestionCurrentBackEndValue(CType(oWindow.ParentWrapping, VSAWrapping), "Casing-Jambs-Trim", "Door Sill")
        Dim strWrappingOption As String = GetQuestionCurrentBackEndValue(CType(oWindow.ParentWrapping, VSAWrapping), "Casing-Jambs-Trim", "Jamb Depth")
        ' The numeric depth drives the VistaLuxe depth bands. The raw text in strWrappingOption is
        ' still matched literally in the Ultra wood-cap and wood-sill tables.
        Dim sngJambDepth As Single = CSng(Frac2Num(strWrappingOption))
        ' Kept separate from sngJambDepth so that the flush-interior reduction below changes only
        ' the value used for banding.
        Dim sngTrueJambDepth As Single = sngJambDepth
        Dim bIsWindowWithFloorSill As Boolean = CC_IsWindowWithFloorSill(oWindow)
        Dim strFloorSill As String = GetQuestionCurrentBackEndValue(CType(oWindow.ParentWrapping, VSAWrapping), "Casing-Jambs-Trim", "Floor Sill on Bottommost Window(s)")

        If oWindow.SeriesName = "VistaLuxe Collection" And bIsCPF = False Then

            ' Only doors and windows with a floor sill reach the sill tables; every other
            ' VistaLuxe unit gets the fixed -0.139 in the Else branch.
            If bIsExteriorDoor Or bIsWindowWithFloorSill Then

                ' For floor-sill windows, the floor sill answer overrides the door sill, the swing
                ' and the jamb thickness. For example, a value that starts with "Match Aluminum"
                ' and contains "Inswing" becomes sill "Aluminum" with swing "Inswing". If the text
                ' names neither swing, the unit's Operation answer stays in force.
                If bIsWindowWithFloorSill = True Then
                    strDoorSill = strFloorSill
                    If strFloorSill.StartsWith("Match Aluminum") Then
                        strDoorSill = "Aluminum"
                    End If
                    If strFloorSill.Contains("Inswing") Then
                        strSwing = "Inswing"
                    ElseIf strFloorSill.Contains("Outswing") Then
                        strSwing = "Outswing"
                    End If
                    If strFloorSill.Contains("1 3/4""") Then
                        strUnitJambThickness = "1 3/4"""
                    ElseIf strFloorSill.Contains("2 1/4""") Then
                        strUnitJambThickness = "2 1/4"""
                    End If
                End If
                ' Inswing units with fixed direct-set sidelites are treated as outswing, so an
                ' aluminum sill takes the -0.495 / -0.528 values instead of the depth-banded ones.
                If strSwing = "Inswing" And strSidelites = "Fixed - Direct Set" Then
                    strSwing = "Outswing"
                End If
                ' The variable holds the question's text, not a Boolean. "Yes" takes 0.3125 off
                ' the depth before banding, which can drop a unit into a lower band.
                Dim bFlushfloor = GetQuestionCurrentBackEndValue(CType(oWindow.ParentWrapping, VSAWrapping), "Casing-Jambs-Trim", "Flush Interior Look")
                If bFlushfloor = "Yes" Then
                    sngTrueJambDepth = sngTrueJambDepth - 0.3125
                End If
                'Per ticket 26400 moved this code in but changed the true depth from sngJambDepth to sngTrueJambDepth
                Dim sixteenthEndMinimum As Boolean = False
                ' At most one of the three flags is set, and only for inswing. For outswing they
                ' all stay False, which does not matter because the outswing branch never reads
                ' them.
                Dim eighthEndMinimum As Boolean = False
                Dim quarterEndMinimum As Boolean = False
                If strSwing = "Inswing" Then

                    ' The band edges depend on the frame thickness. With 2 1/8" or 2 1/4" they are
                    ' 5.9375 and 6.9375; otherwise they are 5.5625 and 6.5625. For example, at 1
                    ' 3/4" a 6.5625 depth is not below 6.5625, so it is quarter; with flush
                    ' interior look it becomes 6.25, which is eighth.
                    If strUnitJambThickness = "2 1/8""" Or strUnitJambThickness = "2 1/4""" Then
                        Select Case sngTrueJambDepth
                            Case Is < 5.9375
                                sixteenthEndMinimum = True
                            Case Is < 6.9375
                                eighthEndMinimum = True
                            Case Else
                                quarterEndMinimum = True
                        End Select
                    Else
                        Select Case sngTrueJambDepth
                            Case Is < 5.5625
                                sixteenthEndMinimum = True
                            Case Is < 6.5625
                                eighthEndMinimum = True
                            Case Else
                                quarterEndMinimum = True
                        End Select
                    End If
                End If
                ' The ADA sills use the same values here and in the Ultra swinging-door branch.
                ' Any sill text not listed leaves the offset at 0.0.
                If strDoorSill = "No Sill" Then
                    sngCSTrueOffset = 0.0
                ElseIf strDoorSill = "ADA-compliant w/ Thermal Break" Then
                    sngCSTrueOffset = -0.5
                ElseIf strDoorSill = "ADA-compliant w/o Thermal Break" Then
                    sngCSTrueOffset = -0.25
                ElseIf strDoorSill = "Aluminum" Then 'remove thermal break value
                    If strSwing = "Inswing" Then
                        ' Interior and exterior get separate values for the same depth band; the
                        ' exterior side has no frame-style split.
                        If strWhichSide = "Interior" Then
                            ' The Accent Plus and Accent 2.0 frame styles use offsets about 0.033
                            ' less negative than other styles in every band, for example -0.468
                            ' against -0.501 in the sixteenth band.
                            If strSiteFramedOpeningStyle.Contains("Accent Plus") Or strSiteFramedOpeningStyle.Contains("Accent 2.0") Then
                                If sixteenthEndMinimum Then
                                    sngCSTrueOffset = -0.468
                                ElseIf eighthEndMinimum Then
                                    sngCSTrueOffset = -0.376
                                ElseIf quarterEndMinimum Then
                                    sngCSTrueOffset = -0.289
                                End If
                            Else
                                If sixteenthEndMinimum Then
                                    sngCSTrueOffset = -0.501
                                ElseIf eighthEndMinimum Then
                                    sngCSTrueOffset = -0.409
                                ElseIf quarterEndMinimum Then
                                    sngCSTrueOffset = -0.321
                                End If
                            End If
                        Else 'Exterior side
                            If sixteenthEndMinimum Then
                                sngCSTrueOffset = -0.5
                            ElseIf eighthEndMinimum Then
                                sngCSTrueOffset = -0.414
                            ElseIf quarterEndMinimum Then
                                sngCSTrueOffset = -0.326
                            End If
                        End If
                    ElseIf strSwing = "Outswing" Then
                        ' Outswing aluminum sills do not depend on depth band or side, only on
                        ' frame style.
                        If strSiteFramedOpeningStyle.Contains("Accent Plus") Or strSiteFramedOpeningStyle.Contains("Accent 2.0") Then
                            sngCSTrueOffset = -0.495
                        Else 'all other products
                            sngCSTrueOffset = -0.528
                        End If
                    End If
                End If
            Else
                ' Fixed offset for VistaLuxe units that are neither exterior doors nor windows
                ' with a floor sill.
                sngCSTrueOffset = -0.139
            End If

        ElseIf oWindow.SeriesName = "Ultra Series" Or (oWindow.SeriesName = "VistaLuxe Collection" And bIsCPF = True) Then

            ' The case is chosen by the product tree name that CustomString returns. A name
            ' outside every Case list leaves the offset at 0.0.
            Select Case strProductTreeName

                Case "Folding Door", "Folding Window"

                    sngCSTrueOffset = -1.28125

                    If oWindow.SeriesName = "Ultra Series" Or (oWindow.SeriesName = "VistaLuxe Collection" And bIsCPF = True) Then
                        sngCSTrueOffset = -1.297
                    End If
                    ' A recessed sill overrides the values above and gives zero offset for folding
                    ' units.
                    If strDoorSill.Contains("Recessed") Then
                        sngCSTrueOffset = 0.0
                    End If


                Case "Sliding Door"

                    ' Sliding doors ignore sill, swing and depth entirely.
                    sngCSTrueOffset = -0.1875 ' 3/16 in

                Case "Pivot Door"

                    ' Only the ADA and no-sill options are mapped here. Any other pivot-door sill,
                    ' such as aluminum or wood, leaves 0.0; an empty answer is treated the same as
                    ' "No Sill".
                    Select Case strDoorSill

                        Case "ADA-compliant w/ Thermal Break"

                            sngCSTrueOffset = -0.5

                        Case "ADA-compliant w/o Thermal Break"

                            sngCSTrueOffset = -0.25

                        Case "No Sill", ""

                            sngCSTrueOffset = 0.0

                    End Select

                Case "Exterior Swinging Door", "Commercial Swinging Door"

                    If strDoorSill = "No Sill" Then
                        sngCSTrueOffset = 0.0
                    ElseIf strDoorSill = "ADA-compliant w/ Thermal Break" Then
                        sngCSTrueOffset = -0.5
                    ElseIf strDoorSill = "ADA-compliant w/o Thermal Break" Then
                        sngCSTrueOffset = -0.25
                    Else

                        ' Once the no-sill and ADA cases are handled, the remaining sills split by
                        ' swing. A swing other than Inswing or Outswing keeps 0.0.
                        If strSwing = "Inswing" Then

                            If strDoorSill = "Aluminum" Then
                                sngCSTrueOffset = -1.28125
                                If oWindow.SeriesName = "Ultra Series" Or (oWindow.SeriesName = "VistaLuxe Collection" And bIsCPF = True) Then
                                    sngCSTrueOffset = -1.297
                                End If

                            ElseIf strDoorSill = "Adjustable Wood Cap" Then
                                ' The offset is looked up by the exact jamb depth text. Each inch
                                ' of depth from 4 9/16" to 6 9/16" makes it about 0.087 less
                                ' negative. A depth not in the list leaves 0.0.
                                Select Case strWrappingOption
                                    Case "4 9/16"""
                                        sngCSTrueOffset = -0.583
                                    Case "5 9/16"""
                                        sngCSTrueOffset = -0.495
                                    Case "6 9/16"""
                                        sngCSTrueOffset = -0.408
                                    Case "6 11/16"""
                                        sngCSTrueOffset = -0.397
                                    Case "7"""
                                        sngCSTrueOffset = -0.37
                                End Select
                            ElseIf strDoorSill.StartsWith("Mahogany") Or strDoorSill.StartsWith("Oak") Or (strDoorSill = "Custom Species Wood Sill") Then
                                ' Same five depths as the wood-cap table, but each entry is about
                                ' 0.62 to 0.63 more negative. For example, at 5 9/16" it is -1.119
                                ' against the cap's -0.495.
                                Select Case strWrappingOption
                                    Case "4 9/16"""
                                        sngCSTrueOffset = -1.205
                                    Case "5 9/16"""
                                        sngCSTrueOffset = -1.119
                                    Case "6 9/16"""
                                        sngCSTrueOffset = -1.033
                                    Case "6 11/16"""
                                        sngCSTrueOffset = -1.023
                                    Case "7"""
                                        sngCSTrueOffset = -0.996
                                End Select
                            End If

                        ElseIf strSwing = "Outswing" Then '31307
                            ' StartsWith lets every aluminum variant match. Low Profile then adds
                            ' 0.21875, so -0.65 becomes -0.43125. Sills outside these prefixes,
                            ' such as Adjustable Wood Cap, stay at 0.0 for outswing.
                            If strDoorSill.StartsWith("Aluminum") Or strDoorSill.StartsWith("Mahogany") Or strDoorSill.StartsWith("Oak") Or (strDoorSill = "Custom Species Wood Sill") Then
                                sngCSTrueOffset = -0.65
                                If strDoorSill = "Aluminum Low Profile" Then
                                    sngCSTrueOffset = sngCSTrueOffset + 0.21875
                                End If
                            End If

                        End If

                    End If

                ' Windows and transoms share one set of nosing-based rules; the type flags below
                ' refine them.
                Case "Sliding Door Transom", "Casement", "Awnings", "Casement/Awning Picture", "Casement/Awning Transom", "French Casement", "Casement Bow", "Casement Bay", "Double Hung", "Single Hung", "Double/Single Hung Studio", "Double/Single Hung Transom", "Double Hung Studio", "Single Hung Studio", "Double Hung Bay", "Single Hung Bay", "Single Sliding Window", "Double Sliding Window", "Triple Sliding Window", "Quad Sliding Window", "Swinging Door Transom"

                    If oWindow.SeriesName = "Ultra Series" Or (oWindow.SeriesName = "VistaLuxe Collection" And bIsCPF = True) Then

                        sngCSTrueOffset = 0.0
                        ' Traditional and Sterling hung units start 1/64 lower (-0.015625) before
                        ' the nosing adjustment is added.
                        If strModel.Contains("Traditional") Or strModel.Contains("Sterling") Then
                            If bIsDoubleHung Or bIsSingleHung Or bIsDoubleSingleHungStudio Or bIsDoubleHungBay Or bIsSingleHungBay Then
                                sngCSTrueOffset = sngCSTrueOffset - 0.015625
                            End If
                        End If

                        If strSillNosing = "3 1/2"" Sill Nosing (BU893/BU894)" Then

                            ' And/AndAlso bind tighter than Or, so the model check applies only to
                            ' the hung and slider group. Any single, double, triple or quad
                            ' sliding flag qualifies on its own. For example, a Traditional double
                            ' hung ends at -0.015625 + 0.03125 = 0.015625.
                            If (strModel.Contains("Traditional") Or strModel.Contains("Sterling")) AndAlso (bIsDoubleHung Or bIsSingleHung Or bIsDoubleSlider Or bIsTripleSlider Or bIsDoubleSingleHungStudio Or bIsDoubleHungBay Or bIsSingleHungBay) Or bIsSingleSliding Or bIsDoubleSliding Or bIsTripleSliding Or bIsQuadSliding Then
                                sngCSTrueOffset = sngCSTrueOffset + 0.03125
                            End If

                        ElseIf strSillNosing = "Custom Sill Nosing" Then

                            ' A custom nosing adds its UD offset minus its width at 0" projection,
                            ' for example 0.25 - 1.5 = -1.25. This happens only when the profile
                            ' number question exists, is visible and has text, the width is above
                            ' zero and the UD offset is not negative; otherwise the offset is left
                            ' unchanged.
                            Dim QG As QuestionGroup
                            QG = oWindow.ParentWrapping.QuestionGroups.Item("Casing-Jambs-Trim")
                            If Not QG Is Nothing Then

                                Dim Q As Question
                                Q = QG.Questions.Item("Custom Sill Nosing Profile#")
                                If Not Q Is Nothing Then
                                    If Q.Visible Then
                                        If Q.CurrentStringValue.Length > 0 Then
                                            Dim QwidthAt0 As Question = QG.Questions.Item("Custom Sill Nosing Profile Width at 0"" Projection")
                                            Dim QudOffset As Question = QG.Questions.Item("Custom Sill Nosing Profile UD Offset")
                                            If Not QwidthAt0 Is Nothing AndAlso Not QudOffset Is Nothing Then
                                                If QwidthAt0.CurrentFloatValue > 0 AndAlso QudOffset.CurrentFloatValue >= 0 Then
                                                    sngCSTrueOffset += QudOffset.CurrentFloatValue - QwidthAt0.CurrentFloatValue
                                                End If
                                            End If
                                        End If

                                    End If
                                End If
                            End If

                        Else

                            ' Uses the same precedence as the standard-nosing test. These units
                            ' subtract 0.109; for example, a Traditional double hung ends at
                            ' -0.015625 - 0.109 = -0.124625.
                            If (strModel.Contains("Traditional") Or strModel.Contains("Sterling")) AndAlso (bIsDoubleHung Or bIsSingleHung Or bIsDoubleSlider Or bIsTripleSlider Or bIsDoubleSingleHungStudio Or bIsDoubleHungBay Or bIsSingleHungBay) Or bIsSingleSliding Or bIsDoubleSliding Or bIsTripleSliding Or bIsQuadSliding Then
                                sngCSTrueOffset = sngCSTrueOffset - 0.109

                            ElseIf strModel.Contains("Magnum") AndAlso (bIsDoubleHung Or bIsSingleHung Or bIsDoubleSingleHungStudio) Or strUnitProfile.StartsWith("UCDS") Or (strUnitProfile.StartsWith("UMDSS")) Or (strUnitProfile.StartsWith("URMDSS")) Or (strUnitProfile.StartsWith("USPSS")) Or (strUnitProfile.StartsWith("URSPSS")) Then
                                ' changes put in for ticket 22385
                                sngCSTrueOffset = sngCSTrueOffset - 0.139
                            Else
                                ' This value matches the Magnum/profile-prefix branch above, so
                                ' every window that is not Traditional/Sterling and not a slider
                                ' ends 0.139 lower.
                                sngCSTrueOffset = sngCSTrueOffset - 0.139
                            End If

                        End If

                    End If

            End Select

        End If

        ' A negative result lowers the sill position and a positive one raises it. Callers get a
        ' single Single value, with no signal that a case went unmatched.
        Return sngCSTrueOffset

    End Function


#End Region

End Class
