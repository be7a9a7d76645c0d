' Builds two description groups for a line item: one listing radius and geometry measurements, and
' one giving reference sash sizes or modified panel widths. Each method sets up a
' clsDescriptionGroup with header and prefix settings and an Order value (24 or 25). It then
' collects the units whose attribute lookup returns "True", falling back to the linked window only
' when SourceCommon has no windows. Each unit becomes zero or more clsSubDescription entries keyed
' by visual indicator, and the group passes through Desc_RemoveDuplicates and then
' Desc_FormatGroupDescription before being appended to DescGroupList. Every measurement is rounded
' with step 0.015625 (1/64) and converted with Num2Frac.
Option Strict Off
Option Explicit On

Imports System.text.regularexpressions
Imports WeltaRia
Imports System.Collections.Generic
Imports TormeVex
Imports WeltaRia.PKLibrary.SharedLibrary

Partial Public Class Description
    Inherits NonCS_Description


    ''' <summary>
    ''' Appends exactly one group to DescGroupList, even when no unit yields text and SubDescList
    ''' stays empty. The other parameters are only read or passed on to the shared helpers.
    ''' </summary>
    Private Sub DescBuild_RadiusGeoDimensions(ByVal SourceCommon As VSACommon, ByVal oLinkedWindow As AWindow, ByVal DescriptionClass As clsDescription, ByVal DescGroupList As List(Of clsDescriptionGroup))


        Dim DescriptionGroup As New clsDescriptionGroup(SourceCommon)


        DescriptionGroup.AddToLineItemShortDescription = True
        DescriptionGroup.FormattedGroupDescription = "Radius-Geo Dimensions"


        DescriptionGroup.HeaderBackEndName = "Radius-Geo Dimensions"
        DescriptionGroup.HeaderDisplayName = "Radius-Geo Dimensions"
        DescriptionGroup.LocationPrefix = "Unit"
        DescriptionGroup.Order = 24
        DescriptionGroup.RemoveDuplicates = True
        DescriptionGroup.ShowHeaderName = True
        DescriptionGroup.ShowLocationPrefix = True
        DescriptionGroup.ShowPrefixOnSingleEntry = True


        Dim UnitList As New WindowList

        ' Only units whose "DescBuild_RadiusGeoDimensions" lookup returns the string "True" take
        ' part, and the comparison is case-sensitive.
        For Each unit As AWindow In SourceCommon.Windows
            If DescBuild_ReturnUnitType_AttrLookup(unit, "DescBuild_RadiusGeoDimensions") = "True" Then
                UnitList.Add(unit)
            End If
        Next


        ' The linked window is used only when SourceCommon.Windows is empty, so the filtering loop
        ' above added nothing. The linked window is then the single unit, gated by its own
        ' additional-line-item lookup for this product code.
        If SourceCommon.Windows.Count <= 0 AndAlso Not oLinkedWindow Is Nothing AndAlso DescBuild_ReturnAdditionalLineItem_AttrLookup(oLinkedWindow, "DescBuild_RadiusGeoDimensions", SourceCommon.ProductCode) = "True" Then
            UnitList.Add(oLinkedWindow)
        End If


        Dim Index As Integer
        For Index = 0 To UnitList.Count - 1

            Dim unitType As String = ""
            ' A dimension qualifies when it is visible and its BackendName contains "Radius",
            ' "Short Side" or "Head Length". The matches are case-sensitive substring matches, so
            ' names such as "Left Radius" also count.
            For Each Dim8 As Dimension In UnitList(Index).Dimensions
                If Dim8.Visible = True AndAlso (Dim8.BackendName.Contains("Radius") Or Dim8.BackendName.Contains("Short Side") Or Dim8.BackendName.Contains("Head Length")) Then

                    ' Removes every "Individual " from the display name, so "Individual Radius" is
                    ' printed as "Radius".
                    Dim DimensionName As String = Replace(Dim8.DisplayName, "Individual ", "")
                    Dim DimensionValue As Single = Dim8.Value
                    ' Zero and negative values are skipped, so a visible but unset dimension adds
                    ' no text.
                    If DimensionValue > 0 Then

                        Dim fracValue As String = CommonConstants.Num2Frac(MathHelpers.Round(DimensionValue, 0.015625))

                        ' Joins the parts with ", ". For example, Radius 12 followed by Short Side
                        ' 30 gives Radius 12", Short Side 30" (each value is whatever Num2Frac
                        ' returns). The trailing """" appends one inch mark after the value.
                        If unitType <> "" Then unitType &= ", "
                        unitType &= DimensionName & " " & fracValue & """"
                    End If
                End If
            Next

            ' A unit with no qualifying positive dimension produces no entry at all, rather than
            ' an empty one.
            If unitType <> "" Then
                Dim SubDescription As New clsSubDescription
                SubDescription.Desc = unitType
                ' ID and Unique_IDs both take the raw VisualIndicator. Unlike the sash method,
                ' commas are kept here.
                SubDescription.ID = UnitList(Index).VisualIndicator
                SubDescription.Unique_IDs = UnitList(Index).VisualIndicator
                DescriptionGroup.SubDescList.add(SubDescription)
            End If

        Next Index

        ' Duplicates are removed before formatting, so the formatted group text is built only from
        ' the remaining entries.
        DescriptionGroup = Desc_RemoveDuplicates(SourceCommon, DescriptionClass, DescriptionGroup)
        DescriptionGroup = Desc_FormatGroupDescription(SourceCommon, DescriptionClass, DescriptionGroup)
        DescGroupList.Add(DescriptionGroup)
    End Sub

    ''' <summary>
    ''' Appends one "Sash" group. "Sash Only" units report reference sash sizes from their
    ''' sub-units, and all other units report nominal and actual panel widths.
    ''' </summary>
    Private Sub DescBuild_Sash(ByVal SourceCommon As VSACommon, ByVal oLinkedWindow As AWindow, ByVal DescriptionClass As clsDescription, ByVal DescGroupList As List(Of clsDescriptionGroup))


        Dim DescriptionGroup As New clsDescriptionGroup(SourceCommon)

        DescriptionGroup.AddToLineItemShortDescription = True
        DescriptionGroup.FormattedGroupDescription = "Sash"


        DescriptionGroup.HeaderBackEndName = "Sash"
        DescriptionGroup.HeaderDisplayName = "Sash"
        DescriptionGroup.LocationPrefix = "Unit"
        DescriptionGroup.Order = 25
        DescriptionGroup.RemoveDuplicates = True
        DescriptionGroup.ShowHeaderName = True
        DescriptionGroup.ShowLocationPrefix = True
        DescriptionGroup.ShowPrefixOnSingleEntry = True

        Dim UnitList As New WindowList

        For Each unit As AWindow In SourceCommon.Windows
            If DescBuild_ReturnUnitType_AttrLookup(unit, "DescBuild_Sash") = "True" Then
                UnitList.Add(unit)
            End If
        Next


        If SourceCommon.Windows.Count <= 0 AndAlso Not oLinkedWindow Is Nothing AndAlso DescBuild_ReturnAdditionalLineItem_AttrLookup(oLinkedWindow, "DescBuild_Sash", SourceCommon.ProductCode) = "True" Then
            UnitList.Add(oLinkedWindow)
        End If


        Dim Index As Integer
        For Index = 0 To UnitList.Count - 1
            ' Branches on the unit type string. Only the exact value "Sash Only" takes the
            ' reference-size path.
            Select Case DescBuild_ReturnUnitType(UnitList(Index))
                Case "Sash Only"
                    Dim ModifyGlassDimension As Boolean = False
                    Dim sashMaterial As String = GetQuestionCurrentBackEndValue(UnitList(Index), "Unit", "Sash Material", True)
                    Dim panelStyle As String = GetQuestionCurrentBackEndValue(UnitList(Index), "Unit", "Panel Style", True)
                    ' Sizes are computed only when CC_RunBOM is true, the unit is not an other
                    ' shape, and the sash material is not "Steel". Every other case leaves this
                    ' unit without entries.
                    If CC_RunBOM(UnitList(Index)) AndAlso Not (CC_IsOtherShape(UnitList(Index)) Or sashMaterial = "Steel") Then
                        ModifyGlassDimension = True
                    End If

                    If ModifyGlassDimension = True Then
                        ' Real Sash sub-units come first. If there are none and the material is
                        ' "Fiberglass", the unit itself stands in as the single item to measure.
                        Dim GlassList As WindowList = UnitList(Index).SubUnits.GetByType(SubUnitTypes.Sash)
                        If GlassList.Count = 0 And sashMaterial = "Fiberglass" Then
                            GlassList.Add(UnitList(Index))
                        End If
                        ' The last fallback is the "Glass" sub-units. If any of them, or the unit
                        ' itself, is not WINDOW_STANDARD, the flag clears and no glass sizes are
                        ' reported. The glass sub-units are still added to the list first.
                        If GlassList.Count = 0 Then
                            For Each subunit As Window In CommonConstants.FindSubUnits(UnitList(Index), "Glass")
                                GlassList.Add(subunit)
                                If Not (subunit.Shape = WindowTypes.WINDOW_STANDARD And UnitList(Index).Shape = WindowTypes.WINDOW_STANDARD) Then
                                    ModifyGlassDimension = False
                                End If
                            Next
                        End If

                        If ModifyGlassDimension Then
                            For Each subunit As AWindow In GlassList
                                Dim SashDimDescription As String = ""
                                ' Items skipped by CC_IsSubUnitIncludedSash, or with a zero or
                                ' negative width or height, add nothing.
                                If CC_IsSubUnitIncludedSash(subunit) AndAlso subunit.Width > 0 AndAlso subunit.Height > 0 Then
                                    Dim IsDoor As Boolean = CC_IsDoor(UnitList(Index))
                                    Dim IsFrenchCasement As Boolean = CC_IsFrenchCasement(UnitList(Index))
                                    Dim IsInswingFrenchCasement As Boolean = CC_IsInswingFrenchCasement(UnitList(Index))
                                    Dim TransomType As String = GetQuestionCurrentBackEndValue(UnitList(Index), "Unit", "Number of Sash in Transom Frame", True)

                                    ' SpecialUnit stays true only for units that are not doors or
                                    ' French casements (either kind) and have no transom answer,
                                    ' and only when the item is not a Glass sub-unit. As a result,
                                    ' Glass sub-units always reach the generic CalculateSashOSM
                                    ' formulas below.
                                    Dim SpecialUnit As Boolean = True
                                    If IsDoor Or IsFrenchCasement Or IsInswingFrenchCasement Or TransomType <> "" Or subunit.SubUnitType = SubUnitTypes.Glass Then
                                        SpecialUnit = False
                                    End If

                                    Dim sashHeight As Single = 0
                                    Dim sashWidth As Single = 0

                                    ' Sash sub-units report their own size directly. Transom and
                                    ' Glass sub-units get computed sizes, and any other type
                                    ' leaves both at zero, so nothing is printed.
                                    If subunit.SubUnitType = SubUnitTypes.Sash Then
                                        sashWidth = subunit.Width
                                        sashHeight = subunit.Height
                                    ElseIf subunit.SubUnitType = SubUnitTypes.Transom Or subunit.SubUnitType = SubUnitTypes.Glass Then
                                        ' Names are tested in order: Top/Upper, then Bottom/Lower,
                                        ' then Center, then Left/Right. A name containing both
                                        ' "Top" and "Left" therefore uses the top formulas.
                                        If SpecialUnit = True AndAlso (subunit.SubUnitName.Contains("Top") Or subunit.SubUnitName.Contains("Upper")) Then
                                            sashWidth = CustomValue("CalculateTopSashOSMWidth", UnitList(Index).ParentCommon, subunit)
                                            sashHeight = CustomValue("CalculateTopSashOSMHeight", UnitList(Index).ParentCommon, subunit)
                                        ElseIf SpecialUnit = True AndAlso (subunit.SubUnitName.Contains("Bottom") Or subunit.SubUnitName.Contains("Lower")) Then
                                            sashWidth = CustomValue("CalculateBottomSashOSMWidth", UnitList(Index).ParentCommon, subunit)
                                            sashHeight = CustomValue("CalculateBottomSashOSMHeight", UnitList(Index).ParentCommon, subunit)
                                        ElseIf SpecialUnit = True AndAlso subunit.SubUnitName.Contains("Center") Then
                                            sashWidth = CustomValue("CalculateCenterSashOSMWidth", UnitList(Index).ParentCommon, subunit)
                                            sashHeight = CustomValue("CalculateCenterSashOSMHeight", UnitList(Index).ParentCommon, subunit)
                                        ElseIf SpecialUnit = True AndAlso (subunit.SubUnitName.Contains("Left") Or subunit.SubUnitName.Contains("Right")) Then
                                            ' Left/right pieces on sliding units get a
                                            ' side-specific width formula. Other units use the
                                            ' flanker width. Height always comes from the flanker
                                            ' height formula, and "Left" wins when the name
                                            ' contains both sides.
                                            If CC_IsSingleSliding(subunit) Or CC_IsDoubleSliding(subunit) Or CC_IsTripleSliding(subunit) Or CC_IsQuadSliding(subunit) Then
                                                If subunit.SubUnitName.Contains("Left") Then
                                                    sashWidth = CustomValue("CalculateLeftSashOSMWidth", UnitList(Index).ParentCommon, subunit)
                                                ElseIf subunit.SubUnitName.Contains("Right") Then
                                                    sashWidth = CustomValue("CalculateRightSashOSMWidth", UnitList(Index).ParentCommon, subunit)
                                                End If
                                            Else
                                                sashWidth = CustomValue("CalculateFlankerSashOSMWidth", UnitList(Index).ParentCommon, subunit)
                                            End If
                                            sashHeight = CustomValue("CalculateFlankerSashOSMHeight", UnitList(Index).ParentCommon, subunit)
                                        Else
                                            sashWidth = CustomValue("CalculateSashOSMWidth", UnitList(Index).ParentCommon, subunit)
                                            sashHeight = CustomValue("CalculateSashOSMHeight", UnitList(Index).ParentCommon, subunit)
                                        End If

                                        ' If either computed dimension matches the sub-unit's or
                                        ' the whole unit's width or height, both are zeroed and
                                        ' nothing is printed. For example, a computed width equal
                                        ' to the unit width suppresses the entry.
                                        If CommonConstants.SinglesAreEqual(sashWidth, subunit.Width) Or CommonConstants.SinglesAreEqual(sashHeight, subunit.Height) Or CommonConstants.SinglesAreEqual(sashWidth, UnitList(Index).Width) Or CommonConstants.SinglesAreEqual(sashHeight, UnitList(Index).Height) Then
                                            sashWidth = 0
                                            sashHeight = 0
                                        End If
                                    End If

                                    ' Both dimensions must be positive, which produces text such
                                    ' as Reference Sash Size <width>" x <height>".
                                    If sashWidth > 0 And sashHeight > 0 Then
                                        Dim fracValue1 As String = CommonConstants.Num2Frac(MathHelpers.Round(sashWidth, 0.015625))
                                        Dim fracValue2 As String = CommonConstants.Num2Frac(MathHelpers.Round(sashHeight, 0.015625))

                                        SashDimDescription = "Reference Sash Size " & fracValue1 & """ x " & fracValue2 & """"
                                    End If
                                End If

                                If SashDimDescription <> "" Then
                                    Dim SubDescription As New clsSubDescription
                                    SubDescription.Desc = SashDimDescription
                                    ' Removes commas and renames "Glass" to "Sash" in the
                                    ' indicator, so "Glass A,B" becomes "Sash AB". ID and
                                    ' Unique_IDs are kept identical.
                                    SubDescription.ID = Replace(Replace(subunit.VisualIndicator, ",", ""), "Glass", "Sash")
                                    SubDescription.Unique_IDs = Replace(Replace(subunit.VisualIndicator, ",", ""), "Glass", "Sash")
                                    DescriptionGroup.SubDescList.add(SubDescription)
                                End If
                            Next
                        End If
                    End If
                ' Every unit type other than "Sash Only" comes here, including units added through
                ' the linked-window fallback.
                Case Else

#Region "Modify Panel Widths"
                    Dim Dim1 As Dimension = UnitList(Index).Dimensions("Modify Panel Widths")
                    Dim ProceedWithMin As Boolean = True

                    If Not Dim1 Is Nothing AndAlso Dim1.Visible = True AndAlso Not Dim1.CurrentAnswer Is Nothing AndAlso Dim1.CurrentAnswer.Visible = True AndAlso Dim1.CurrentAnswerBackendName = "Yes" Then
                        ProceedWithMin = True
                    End If

                    ' ProceedWithMin starts True, so the panel checks below run for every unit
                    ' that reaches this branch.
                    If ProceedWithMin = True Then
                        ' First pass over the Sash panels: if any panel has a visible "Nominal
                        ' Panel Call Width" answer other than "Calculate", the whole unit is
                        ' flagged.
                        Dim AnyNonCalculateLeftSide As Boolean = False

                        For Each Panel As AWindow In UnitList(Index).SubUnits.GetByType(SubUnitTypes.Sash)
                            Dim Dim2 As Dimension = Panel.Dimensions("Nominal Panel Call Width")

                            If Not Dim2 Is Nothing AndAlso Dim2.Visible = True AndAlso Not Dim2.CurrentAnswer Is Nothing AndAlso Dim2.CurrentAnswer.Visible = True AndAlso Dim2.CurrentAnswerBackendName <> "Calculate" Then
                                AnyNonCalculateLeftSide = True
                            End If
                        Next

                        ' Second pass: once the unit is flagged, every panel with a visible
                        ' call-width answer is described, including panels answered "Calculate".
                        ' Panels of an unflagged unit produce nothing.
                        For Each Panel As AWindow In UnitList(Index).SubUnits.GetByType(SubUnitTypes.Sash)
                            Dim WorkingDescription As String = ""

                            If AnyNonCalculateLeftSide = True Then
                                Dim Dim2 As Dimension = Panel.Dimensions("Nominal Panel Call Width")

                                If Not Dim2 Is Nothing AndAlso Dim2.Visible = True AndAlso Not Dim2.CurrentAnswer Is Nothing AndAlso Dim2.CurrentAnswer.Visible = True Then
                                    If WorkingDescription <> "" Then WorkingDescription &= ", "
                                    WorkingDescription &= "Modify Panel Widths"

                                    ' Nominal comes from the "Nominal Panel Width" dimension value
                                    ' and Actual from the panel's Width. A panel missing that
                                    ' dimension gets only the "Modify Panel Widths" text.
                                    Dim Dim3 As Dimension = Panel.Dimensions("Nominal Panel Width")
                                    If Not Dim3 Is Nothing AndAlso Dim3.Visible = True Then
                                        If WorkingDescription <> "" Then WorkingDescription &= ", "
                                        WorkingDescription &= "Nominal " & CommonConstants.Num2Frac(MathHelpers.Round(Dim3.Value, 0.015625)) & """"
                                        If WorkingDescription <> "" Then WorkingDescription &= ", "
                                        WorkingDescription &= "Actual " & CommonConstants.Num2Frac(MathHelpers.Round(Panel.Width, 0.015625)) & """"
                                    End If
                                End If
                            End If

                            If WorkingDescription <> "" Then
                                Dim SubDescription As New clsSubDescription
                                SubDescription.Desc = WorkingDescription
                                ' Commas are stripped from the panel indicator, which serves as
                                ' both ID and Unique_IDs.
                                SubDescription.ID = Replace(Panel.VisualIndicator, ",", "")
                                SubDescription.Unique_IDs = Replace(Panel.VisualIndicator, ",", "")
                                DescriptionGroup.SubDescList.add(SubDescription)
                            End If
                        Next
                    End If
#End Region
            End Select
        Next Index

        ' Runs the same duplicate-removal and formatting steps, in the same order, as the radius
        ' group before appending.
        DescriptionGroup = Desc_RemoveDuplicates(SourceCommon, DescriptionClass, DescriptionGroup)
        DescriptionGroup = Desc_FormatGroupDescription(SourceCommon, DescriptionClass, DescriptionGroup)

        DescGroupList.Add(DescriptionGroup)
    End Sub

End Class
