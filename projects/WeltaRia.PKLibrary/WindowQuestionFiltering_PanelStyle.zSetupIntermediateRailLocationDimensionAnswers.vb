' Computes and defaults panel-style sash dimensions. One function turns the offset answer for an
' intermediate rail into its location and its height from the bottom of the slab. Another derives
' a head rail radius from the parent's width for one head rail shape. A sub resets rail and stile
' widths, panel questions and the head rail radius to default answers. Both functions unlock the
' dimension they are asked about and return its answer as a string, while the sub works through
' copy helpers keyed by subunit name, question group and row label.
Imports System.Math
Imports WeltaRia.CommonLibrary


Partial Public Class WindowQuestionFiltering_PanelStyle
    Inherits WeltaRia.VSAPKLibrary


#Region "Imported Functions from PK3.evdavik (WindowQuestionFiltering_PanelStyle_Part5)"

#Region "DimensionOptions: effectively configure options - set overall availability"

    ''' <summary>
    ''' Returns the answer for oDimension on an intermediate rail subunit. That is the location
    ''' string from zOffsetsIntermediateRailLocations or, when oDimension is the bottom-of-slab
    ''' dimension and that string is numeric, the location raised by the sill rail height, the
    ''' subunit's own height and the glazing bead offset. Along the way it stores and hides the
    ''' plain location and fills and unlocks the bottom-of-slab dimension, each only where that
    ''' dimension exists on the subunit.
    ''' </summary>
    Private Function zSetupIntermediateRailLocationDimensionAnswers(ByVal Sourcewindow As WeltaRia.AWindow, _
                                                                    ByVal oSubunit As WeltaRia.AWindow, _
                                                                    ByVal oDimension As WeltaRia.Dimension) _
                                                                    As String


        ' Climbs ParentWindow links to the root unit; that root is only handed on to the offset
        ' lookup below.
        Dim oWindow As WeltaRia.Window
        oWindow = Sourcewindow
        Do While Not oWindow.ParentWindow Is Nothing
            'gets single or multiprofile level unit  
            oWindow = oWindow.ParentWindow
        Loop

        ' Sill and head rail heights are read from the top-level sash ancestor of oSubunit, not
        ' from Sourcewindow.
        Dim oParentUnit As WeltaRia.Window
        oParentUnit = GetParentWindow(oSubunit, SubUnitTypes.ogTopLevelSash)

        Dim dHeadRailHeight As Single
        Dim dSprayGlazeDimensionOffset As Single
        Dim dIntermediateLocationAnswer As String
        Dim dSillRailHeight As Single
        Dim dIntermediateLocation As Single
        Dim dIntermediateLocationFromBottomOfSlab As Single
        Dim dSubUnitHeight As Single
        Dim dSubUnitName As String
        Dim dDimension As String

        dDimension = oDimension.BackendName
        dSprayGlazeDimensionOffset = GetStile_And_RailGlazingBeadDetailOffset(Sourcewindow)
        dSubUnitName = oSubunit.SubUnitName
        dSubUnitHeight = oSubunit.Height
        dSillRailHeight = GetSubUnitHeight(oParentUnit, "Sill Rail")
        dHeadRailHeight = GetSubUnitHeight(oParentUnit, "Head Rail")
        ' The requested dimension is unlocked before any answer is known, so it ends up unlocked
        ' even when the answer turns out non-numeric.
        oSubunit.Dimensions(dDimension).Locked = False

        dIntermediateLocation = 0

        dIntermediateLocationAnswer = zOffsetsIntermediateRailLocations(Sourcewindow, oWindow, oParentUnit, dSubUnitName)
        ' This stays 40 when the answer is numeric but the subunit is not Intermediate Rail 1
        ' to 6. A non-numeric answer is returned as it came back, and neither location dimension
        ' is touched.
        dIntermediateLocationFromBottomOfSlab = 40
        If IsNumeric(dIntermediateLocationAnswer) Then

            ' The numeric string is converted implicitly to Single here, and all later arithmetic
            ' works on that value.
            dIntermediateLocation = dIntermediateLocationAnswer
            Dim templabel As String
            If Not oSubunit.Dimensions.Item("Intermediate Rail Location") Is Nothing Then
                oSubunit.Dimensions("Intermediate Rail Location").Value = dIntermediateLocation
                ' The plain location is stored but hidden whichever dimension was asked for.
                oSubunit.Dimensions.Item("Intermediate Rail Location").Visible = False
            End If

            If Not oSubunit.Dimensions.Item("Intermediate Rail Location from Bottom of Slab") Is Nothing Then
                templabel = dSubUnitName

                Select Case templabel
                    Case "Intermediate Rail 1", "Intermediate Rail 2", "Intermediate Rail 3", "Intermediate Rail 4", "Intermediate Rail 5", "Intermediate Rail 6"
                        ' For example, a location of 20 with a sill rail of 4.5, a subunit height
                        ' of 4.5 and an offset of 0.25 gives 29.25.
                        dIntermediateLocationFromBottomOfSlab = dIntermediateLocation + dSillRailHeight + dSubUnitHeight + dSprayGlazeDimensionOffset

                        oSubunit.Dimensions.Item("Intermediate Rail Location from Bottom of Slab").Value = dIntermediateLocationFromBottomOfSlab
                        oSubunit.Dimensions.Item("Intermediate Rail Location from Bottom of Slab").Locked = False
                End Select
            End If

            ' Only the bottom-of-slab dimension gets the converted figure back; any other
            ' dimension receives the offset answer string unchanged.
            If oDimension.BackendName = "Intermediate Rail Location from Bottom of Slab" Then
                dIntermediateLocationAnswer = dIntermediateLocationFromBottomOfSlab
            End If

        End If

        Return dIntermediateLocationAnswer


    End Function

    ''' <summary>
    ''' Returns a head rail radius as a string, derived from the parent subunit's width and a pitch
    ''' picked from a width table, and unlocks the requested dimension first. It returns "0" for
    ''' every head rail shape other than RectOutArchIn.
    ''' </summary>
    Private Function zSetupHeadRailRadiusDimensionValue(ByVal Sourcewindow As WeltaRia.AWindow, _
                                                        ByVal oSubunit As WeltaRia.AWindow, _
                                                        ByVal oDimension As WeltaRia.Dimension) _
                                                        As String


        Dim oWindow As WeltaRia.AWindow
        'gets single or multiprofile level unit  
        oWindow = Sourcewindow
        Do While Not oWindow.ParentWindow Is Nothing
            'gets single or multiprofile level unit  
            oWindow = oWindow.ParentWindow
        Loop

        Dim cHeadRailTypeAnswer As String
        ' The shape is read from the subunit's own question; any value but RectOutArchIn returns
        ' "0" before the dimension is unlocked.
        cHeadRailTypeAnswer = GetQuestionCurrentBackEndValue(oSubunit, "General Sash Or Slab Options", "Head Rail Shape", False, "")

        If cHeadRailTypeAnswer <> "RectOutArchIn" Then
            Return CStr(0)
        End If

        'Get parent subunit
        Dim oParentUnit As WeltaRia.AWindow
        Dim sParentUnitName As String = ""
        ' The parent's width, not the subunit's, serves as the pocket width in the radius math
        ' below.
        oParentUnit = oSubunit.ParentWindow
        If Not oParentUnit Is Nothing Then
            sParentUnitName = oParentUnit.SubUnitName
        End If

        Dim dHeadRailHeight As Single
        Dim dSprayGlazeDimensionOffset As Single
        Dim dSillRailHeight As Single
        Dim dSubUnitHeight As Single
        Dim dSubUnitName As String
        Dim dDimension As String

        dDimension = oDimension.BackendName
        dSprayGlazeDimensionOffset = GetStile_And_RailGlazingBeadDetailOffset(Sourcewindow)
        dSubUnitName = oSubunit.SubUnitName
        dSubUnitHeight = oSubunit.Height
        dSillRailHeight = GetSubUnitHeight(Sourcewindow, "Sill Rail")
        dHeadRailHeight = GetSubUnitHeight(Sourcewindow, "Head Rail")

        oSubunit.Dimensions(dDimension).Locked = False

        Dim dsubUnitHalfWidth As Single
        Dim dHeadRailPocketWidth As Single
        Dim dNominalPitch As Single
        Dim dNominalPitchMinusStileWidths As Single
        Dim dHeadRailRadius As Single

        dNominalPitchMinusStileWidths = 0.0

        dHeadRailPocketWidth = oParentUnit.Width
        ' Ten is taken off the pocket width to give the span whose half is squared below.
        dsubUnitHalfWidth = dHeadRailPocketWidth - 10
        dNominalPitch = 0

        ' The pitch steps up in bands ending at 31.8125, 33.8125, 35.8125 and 41.8125. A width
        ' exactly on a boundary falls in the next band, so 31.8125 gives 1.816 and anything from
        ' 41.8125 up gives 1.875.
        If dHeadRailPocketWidth < 31.8125 Then
            dNominalPitch = 1.797
        ElseIf dHeadRailPocketWidth < 33.8125 Then
            dNominalPitch = 1.816
        ElseIf dHeadRailPocketWidth < 35.8125 Then
            dNominalPitch = 1.832
        ElseIf dHeadRailPocketWidth < 41.8125 Then
            dNominalPitch = 1.845
        Else
            dNominalPitch = 1.875
        End If

        ' With span c and pitch h this computes ((c/2)² / h + h − 4.5) / 2, the form of a circle's
        ' radius from chord and rise, c²/(8h) + h/2, less 2.25. For a width of 30: c = 20, h =
        ' 1.797, 100 / 1.797 = 55.648, plus 1.797 minus 4.5 = 52.945, halved = 26.47.
        dHeadRailRadius = dsubUnitHalfWidth / 2
        dHeadRailRadius = dHeadRailRadius * dHeadRailRadius
        dHeadRailRadius = dHeadRailRadius / dNominalPitch
        dHeadRailRadius = dHeadRailRadius + dNominalPitch - 4.5
        dHeadRailRadius = dHeadRailRadius / 2

        ' The Single result is converted implicitly to the String return type.
        Return dHeadRailRadius

    End Function

    ''' <summary>
    ''' Writes default answers through the copy helpers, choosing the set by the Panel Style answer
    ''' and the stile width by the Sash Material answer. In every case it ends by setting the head
    ''' rail radius to 0.
    ''' </summary>
    Private Sub zSetDefaultDimensions(ByVal SourceWindow As WeltaRia.AWindow)


        Dim PanelStyleAnswerValue As String
        PanelStyleAnswerValue = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Panel Style", True, "")

        Dim cMaterialTypeAnswer As String
        cMaterialTypeAnswer = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Sash Material", True, "")

        Dim cPanelProfileAnswer As String
        cPanelProfileAnswer = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Panel Profile", True, "")

        'Remember to Default the Panel Configuration and Panel Profile to Raised so we do not get the change in height message each time the stiles or rail dimensions were changed
        Dim WoodPanelProfileType As String
        WoodPanelProfileType = "Raised"

        ' A profile answer containing Flat anywhere gives Flat; every other answer, including an
        ' empty one, leaves Raised.
        If cPanelProfileAnswer.Contains("Flat") Then
            WoodPanelProfileType = "Flat"
        End If

        Dim i As Integer
        Dim MaxIntermediateRailNumber As Integer
        Dim j As Integer

        Dim MaxIntermediateStileNumber As Integer
        If PanelStyleAnswerValue = "Configure Panel Style" Then

            MaxIntermediateRailNumber = 6

            ' Under the configure style all six intermediate rails get the 4 1/2" width.
            For i = 1 To MaxIntermediateRailNumber
                zSetStandardSubUnit_DimensionCurrentAnswer_Copy(SourceWindow, "Intermediate Rail " & i, "Intermediate Rail Width", "4 1/2""", "")
            Next

            ' That gives 6 × 7 = 42 stile subunits, Intermediate Stile 1 to 42, each getting a
            ' width.
            MaxIntermediateStileNumber = MaxIntermediateRailNumber * (MaxIntermediateRailNumber + 1)

            For j = 1 To MaxIntermediateStileNumber
                ' Extruded material takes 4 5/8" stiles and every other material takes 4 1/2", the
                ' same split as the other branch uses.
                If cMaterialTypeAnswer = "Extruded" Then
                    zSetStandardSubUnit_DimensionCurrentAnswer_Copy(SourceWindow, "Intermediate Stile " & j, "Intermediate Stile Width", "4 5/8""", "")
                Else
                    zSetStandardSubUnit_DimensionCurrentAnswer_Copy(SourceWindow, "Intermediate Stile " & j, "Intermediate Stile Width", "4 1/2""", "")
                End If


            Next
        Else

            ' Without the configure style only three rails and four stiles get widths, and rows 1
            ' to 4 of columns 1 and 2 are reset to glass.
            zSetStandardSubUnit_DimensionCurrentAnswer_Copy(SourceWindow, "Intermediate Rail 1", "Intermediate Rail Width", "4 1/2""", "")
            zSetStandardSubUnit_DimensionCurrentAnswer_Copy(SourceWindow, "Intermediate Rail 2", "Intermediate Rail Width", "4 1/2""", "")
            zSetStandardSubUnit_DimensionCurrentAnswer_Copy(SourceWindow, "Intermediate Rail 3", "Intermediate Rail Width", "4 1/2""", "")

            zSetStandardSubUnit_QuestionAnswer_Copy(SourceWindow, "Opening", "General Sash Or Slab Options", "Number of Intermediate Stiles", "0", "")

            zSetStandardSubUnit_QuestionAnswer_Copy(SourceWindow, "Column 1", "Intermediate Stiles and Panels", "Panel Type", "Glass", "Row 1")
            zSetStandardSubUnit_QuestionAnswer_Copy(SourceWindow, "Column 2", "Intermediate Stiles and Panels", "Panel Type", "Glass", "Row 1")
            zSetStandardSubUnit_QuestionAnswer_Copy(SourceWindow, "Column 1", "Intermediate Stiles and Panels", "Panel Type", "Glass", "Row 2")
            zSetStandardSubUnit_QuestionAnswer_Copy(SourceWindow, "Column 2", "Intermediate Stiles and Panels", "Panel Type", "Glass", "Row 2")
            zSetStandardSubUnit_QuestionAnswer_Copy(SourceWindow, "Column 1", "Intermediate Stiles and Panels", "Panel Type", "Glass", "Row 3")
            zSetStandardSubUnit_QuestionAnswer_Copy(SourceWindow, "Column 2", "Intermediate Stiles and Panels", "Panel Type", "Glass", "Row 3")
            zSetStandardSubUnit_QuestionAnswer_Copy(SourceWindow, "Column 1", "Intermediate Stiles and Panels", "Panel Type", "Glass", "Row 4")
            zSetStandardSubUnit_QuestionAnswer_Copy(SourceWindow, "Column 2", "Intermediate Stiles and Panels", "Panel Type", "Glass", "Row 4")

            zSetStandardSubUnit_QuestionAnswer_Copy(SourceWindow, "Row 1", "General Sash Or Slab Options", "Number of Intermediate Stiles", "0", "")
            ' The same Wood Panel subunit is addressed per row through the last argument, so each
            ' of rows 1 to 4 gets its own panel type and configuration.
            zSetStandardSubUnit_QuestionAnswer_Copy(SourceWindow, "Wood Panel", "Intermediate Stiles and Panels", "Wood Panel Type", WoodPanelProfileType, "Row 1")
            zSetStandardSubUnit_QuestionAnswer_Copy(SourceWindow, "Wood Panel", "Intermediate Stiles and Panels", "Panel Configuration", "None", "Row 1")

            zSetStandardSubUnit_QuestionAnswer_Copy(SourceWindow, "Row 2", "General Sash Or Slab Options", "Number of Intermediate Stiles", "0", "")
            zSetStandardSubUnit_QuestionAnswer_Copy(SourceWindow, "Wood Panel", "Intermediate Stiles and Panels", "Wood Panel Type", WoodPanelProfileType, "Row 2")
            zSetStandardSubUnit_QuestionAnswer_Copy(SourceWindow, "Wood Panel", "Intermediate Stiles and Panels", "Panel Configuration", "None", "Row 2")

            zSetStandardSubUnit_QuestionAnswer_Copy(SourceWindow, "Row 3", "General Sash Or Slab Options", "Number of Intermediate Stiles", "0", "")
            zSetStandardSubUnit_QuestionAnswer_Copy(SourceWindow, "Wood Panel", "Intermediate Stiles and Panels", "Wood Panel Type", WoodPanelProfileType, "Row 3")
            zSetStandardSubUnit_QuestionAnswer_Copy(SourceWindow, "Wood Panel", "Intermediate Stiles and Panels", "Panel Configuration", "None", "Row 3")

            zSetStandardSubUnit_QuestionAnswer_Copy(SourceWindow, "Row 4", "General Sash Or Slab Options", "Number of Intermediate Stiles", "0", "")
            zSetStandardSubUnit_QuestionAnswer_Copy(SourceWindow, "Wood Panel", "Intermediate Stiles and Panels", "Wood Panel Type", WoodPanelProfileType, "Row 4")
            zSetStandardSubUnit_QuestionAnswer_Copy(SourceWindow, "Wood Panel", "Intermediate Stiles and Panels", "Panel Configuration", "None", "Row 4")

            ' The ElseIf below covers exactly the case this test leaves out, so one of the two
            ' width sets is always written.
            If cMaterialTypeAnswer <> "Extruded" Then
                zSetStandardSubUnit_DimensionCurrentAnswer_Copy(SourceWindow, "Intermediate Stile 1", "Intermediate Stile Width", "4 1/2""", "")
                zSetStandardSubUnit_DimensionCurrentAnswer_Copy(SourceWindow, "Intermediate Stile 2", "Intermediate Stile Width", "4 1/2""", "")
                zSetStandardSubUnit_DimensionCurrentAnswer_Copy(SourceWindow, "Intermediate Stile 3", "Intermediate Stile Width", "4 1/2""", "")
                zSetStandardSubUnit_DimensionCurrentAnswer_Copy(SourceWindow, "Intermediate Stile 4", "Intermediate Stile Width", "4 1/2""", "")
            ElseIf cMaterialTypeAnswer = "Extruded" Then
                zSetStandardSubUnit_DimensionCurrentAnswer_Copy(SourceWindow, "Intermediate Stile 1", "Intermediate Stile Width", "4 5/8""", "")
                zSetStandardSubUnit_DimensionCurrentAnswer_Copy(SourceWindow, "Intermediate Stile 2", "Intermediate Stile Width", "4 5/8""", "")
                zSetStandardSubUnit_DimensionCurrentAnswer_Copy(SourceWindow, "Intermediate Stile 3", "Intermediate Stile Width", "4 5/8""", "")
                zSetStandardSubUnit_DimensionCurrentAnswer_Copy(SourceWindow, "Intermediate Stile 4", "Intermediate Stile Width", "4 5/8""", "")
            End If

            ' These closing copies pass an empty row label, unlike the per-row calls above.
            zSetStandardSubUnit_QuestionAnswer_Copy(SourceWindow, "Wood Panel", "Intermediate Stiles and Panels", "Panel Configuration", "None", "")
            zSetStandardSubUnit_QuestionAnswer_Copy(SourceWindow, "Opening", "Intermediate Stiles and Panels", "Panel Type", "Glass", "")
            zSetStandardSubUnit_QuestionAnswer_Copy(SourceWindow, "Opening", "General Sash Or Slab Options", "Number of Intermediate Rails", "0", "")
            ' This shape is not RectOutArchIn, so the radius function above returns "0" while it
            ' holds.
            zSetStandardSubUnit_QuestionAnswer_Copy(SourceWindow, "Head Rail", "General Sash Or Slab Options", "Head Rail Shape", "StandardHorizontalRect", "")

        End If

        ' Runs after both branches, so the head rail radius returns to 0 whatever the panel style.
        zSetStandardSubUnit_DimensionFloatValue_Copy(SourceWindow, "Head Rail", "Rail Radius", 0, "")


    End Sub
#End Region

#End Region

End Class
