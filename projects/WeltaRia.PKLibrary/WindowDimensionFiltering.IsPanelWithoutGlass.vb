' Helpers that read a window's current answers and adjust how its dimensions are shown, locked and
' selected. The predicates test the "Sash Split" answer's backend name for substrings, or look up
' an attribute from the panel style. The locking subs choose settings from the unit count,
' FilterBowBayDeflection hides deflection angles on bay and bow sets, and
' ModifyWindowStilesandRails shows and preselects the stiles-and-rails dimension for certain
' transoms. Each method reads the window when called and keeps no state between calls.
Option Strict Off
Option Explicit On

Imports System.Math
Imports TormeVex
Imports WeltaRia
Imports ZALDETIA.PK200
Imports ZALDETIA.PK2
Imports ZALDETIA.PK3
Imports ZALDETIA.Interface
Imports ZALDETIA.DataAccessInterface
Partial Public Class WindowDimensionFiltering
	Inherits WeltaRia.VSAPKLibrary

    ''' <summary>
    ''' Feeds the panel style backend value as a key to PK_LookupAttribute under the identifier
    ''' "95", with "-" for both remaining keys.
    ''' </summary>
    Private Function IsPanelWithoutGlass(ByVal SourceWindow As AWindow) As Boolean
        Dim strPanelStyle As Object
        Dim strIsPanelwithoutGlass As String
        strPanelStyle = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Panel Style", True)

        strIsPanelwithoutGlass = PK_LookupAttribute(SourceWindow, "95", CStr(strPanelStyle), "-", "-")
        ' The comparison is case-sensitive, so only the exact text "True" gives True; "true", an
        ' empty result or anything else gives False.
        If strIsPanelwithoutGlass = "True" Then
            Return True
        Else
            Return False
        End If

    End Function

    ''' <summary>
    ''' Matches "Cottage" anywhere in the backend name. It is not exclusive with the Custom and
    ''' Reverse checks when a name holds more than one of those substrings.
    ''' </summary>
    Private Function IsStandardCottage(ByVal SourceWindow As AWindow) As Boolean
        Dim oDimension As Dimension
        oDimension = SourceWindow.Dimensions("Sash Split")
        If Not oDimension Is Nothing Then
            If Not oDimension.CurrentAnswer Is Nothing Then
                ' String.Contains is ordinal and case-sensitive, so "cottage" in lower case would
                ' not match.
                If oDimension.CurrentAnswer.BackendName.Contains("Cottage") Then
                    Return True
                End If
            End If
        End If
        Return False
    End Function

    ''' <summary>
    ''' Returns True for any Sash Split answer whose backend name contains "Custom"; the name need
    ''' not also contain "Cottage".
    ''' </summary>
    Private Function IsCustomCottage(ByVal SourceWindow As AWindow) As Boolean
        Dim oDimension As Dimension
        oDimension = SourceWindow.Dimensions("Sash Split")
        If Not oDimension Is Nothing Then
            If Not oDimension.CurrentAnswer Is Nothing Then
                If oDimension.CurrentAnswer.BackendName.Contains("Custom") Then
                    Return True
                End If
            End If
        End If
        Return False
    End Function
    ''' <summary>
    ''' Vinyl windows are judged by the Sash Split name alone. Other windows need a Custom split
    ''' whose custom value is below 50.
    ''' </summary>
    Private Function IsReverseCottage(ByVal SourceWindow As AWindow) As Boolean
        Dim oDimSashSplit As Dimension
        If CC_IsVinyl(SourceWindow) Then
            'add the check for Vinyl Cottage as well
            oDimSashSplit = SourceWindow.Dimensions("Sash Split")
            If Not oDimSashSplit Is Nothing Then
                If Not oDimSashSplit.CurrentAnswer Is Nothing Then
                    If oDimSashSplit.CurrentAnswer.BackendName.Contains("Reverse") Then
                        Return True
                    End If
                End If
            End If
        Else
            Dim oDimSashSplitCuastom As Dimension
            oDimSashSplit = SourceWindow.Dimensions("Sash Split")
            ' Both dimensions must exist, otherwise the result is False even when the Sash Split
            ' answer names Custom.
            oDimSashSplitCuastom = SourceWindow.Dimensions("Custom Sash Split")
            If Not oDimSashSplit Is Nothing AndAlso Not oDimSashSplitCuastom Is Nothing Then
                If Not oDimSashSplit.CurrentAnswer Is Nothing Then
                    'and the value is < 50
                    If oDimSashSplit.CurrentAnswer.BackendName.Contains("Custom") And oDimSashSplitCuastom.Value < 50 Then
                        Return True
                    End If
                End If
            End If
        End If
        Return False
    End Function

    Private Function IsThirdSplit(ByVal SourceWindow As AWindow) As Boolean
        Dim oDimension As Dimension
        oDimension = SourceWindow.Dimensions("Sash Split")
        If Not oDimension Is Nothing Then
            If Not oDimension.CurrentAnswer Is Nothing Then
                ' The spaces around the dashes are part of the match, so a name written as
                ' "1/3-1/3-1/3" gives False.
                If oDimension.CurrentAnswer.BackendName.Contains("1/3 - 1/3 - 1/3") Then
                    Return True
                End If
            End If
        End If
        Return False
    End Function

    Private Function IsQuarterHalfSplit(ByVal SourceWindow As AWindow) As Boolean
        Dim oDimension As Dimension
        oDimension = SourceWindow.Dimensions("Sash Split")
        If Not oDimension Is Nothing Then
            If Not oDimension.CurrentAnswer Is Nothing Then
                If oDimension.CurrentAnswer.BackendName.Contains("1/4 - 1/2 - 1/4") Then
                    Return True
                End If
            End If
        End If
        Return False
    End Function

    ''' <summary>
    ''' This never sets Locked to True. A window with two or more units only requires every unit in
    ''' the set to be selected and keeps its current lock. One unit, or zero, unlocks the dimension
    ''' and clears that requirement.
    ''' </summary>
    Private Sub LockSashSplit(ByVal SourceWindow As AWindow)
        Dim oDimension As Dimension
        oDimension = SourceWindow.Dimensions("Sash Split")
        If Not oDimension Is Nothing Then
            If SourceWindow.NumberOfUnits > 1 Then
                oDimension.RequireAllUnitsInWindowSetSelected = True
            Else
                oDimension.Locked = False
                oDimension.RequireAllUnitsInWindowSetSelected = False
            End If
        End If
    End Sub

    ''' <summary>
    ''' Applies the same unit-count rule as LockSashSplit to a dimension the caller passes in. A
    ''' Nothing dimension is ignored.
    ''' </summary>
    Private Sub LockDrop(ByVal SourceWindow As AWindow, ByVal oDim As Dimension)
        If Not oDim Is Nothing Then
            If SourceWindow.NumberOfUnits > 1 Then
                oDim.RequireAllUnitsInWindowSetSelected = True
            Else
                oDim.Locked = False
                oDim.RequireAllUnitsInWindowSetSelected = False
            End If
        End If
    End Sub


    ''' <summary>
    ''' The deflection dimension is read from the window set, not the window. Hidden answers are
    ''' never made visible again here, so an earlier hide stays in effect.
    ''' </summary>
    Private Sub FilterBowBayDeflection(ByVal SourceWindowset As AWindowset, ByVal SourceWindow As AWindow)
        If (SourceWindowset.ProductConfiguration = ProductConfigurations.pcWindowsetBay) Or (SourceWindowset.ProductConfiguration = ProductConfigurations.pcWindowsetBow) Then
            Dim oFourMullDeflDim As Dimension
            oFourMullDeflDim = SourceWindowset.Dimensions("Angle Of Deflection")
            If CC_IsDoubleHungBay(SourceWindow) Or CC_IsSingleHungBay(SourceWindow) Then
                'hide the 90 deg when it is Double Hung or Single Hung Bay
                If Not oFourMullDeflDim Is Nothing Then
                    If Not oFourMullDeflDim.Answers("90") Is Nothing Then
                        oFourMullDeflDim.Answers("90").Visible = False
                    End If
                End If
            Else
                ' A bow set that is not double or single hung falls through with no change. Only
                ' bay sets hide "10" for vinyl or "9" otherwise.
                If SourceWindowset.ProductConfiguration = ProductConfigurations.pcWindowsetBay AndAlso Not oFourMullDeflDim Is Nothing Then
                    If CC_IsVinyl(SourceWindow) Then
                        If Not oFourMullDeflDim.Answers("10") Is Nothing Then
                            oFourMullDeflDim.Answers("10").Visible = False
                        End If
                    Else
                        If Not oFourMullDeflDim.Answers("9") Is Nothing Then
                            oFourMullDeflDim.Answers("9").Visible = False
                        End If
                    End If

                End If
            End If
        End If

    End Sub


    Public Sub ModifyWindowStilesandRails(ByVal SourceWindow As AWindow)
        Dim SourceDim As Dimension
        Dim bTrns, bCust, bRect, bOnDevServer, bDH, bDoubleSingleHungTransom, bSliderTransom As Boolean
        Dim strUnitType, strSashMaterial, strModels, strSashCount, strPanelStyle As String


        bOnDevServer = CSSharedFunctions.CC_IsUserOnDevServer(SourceWindow)
        bTrns = CC_IsSwingingDoorTransom(SourceWindow)
        bDH = CC_IsDHProduct(SourceWindow)
        bDoubleSingleHungTransom = CC_IsDoubleSingleHungTransom(SourceWindow)
        bSliderTransom = CC_IsSlidingDoorTransom(SourceWindow)

        'filtering for the dimension Modify Window Stiles and Rails for Transom only for WindowSet
        strUnitType = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Unit Type", True)
        strSashMaterial = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Sash Material", True)

        strModels = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Model", True)
        strSashCount = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Number of Sash in Transom Frame", True)
        strPanelStyle = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Panel Style", True)

        bCust = CC_IsGeometric(SourceWindow)
        bRect = CC_IsRectangle(SourceWindow)

        SourceDim = SourceWindow.Dimensions("Modify Window Stiles and Rails")

        If Not SourceDim Is Nothing Then
            ' Applies only to a swinging-door transom with one of the three listed unit types and
            ' the "Match Inswing Door Profile" model. The dimension is shown and unlocked, and
            ' "No" is hidden. "Yes" is also hidden unless the window is geometric or rectangular.
            If bTrns And (strUnitType = "Complete Unit" Or strUnitType = "Mull Kit" Or strUnitType = "Sash Only") And strModels = "Match Inswing Door Profile" Then
                SourceDim.Visible = True
                SourceDim.Answers.SetVisible(False, "No")
                SourceDim.Locked = False
                If (Not bCust And Not bRect) Then
                    SourceDim.Answers.SetVisible(False, "Yes")
                End If

            End If
            ' When translation check 13 is not allowed, the visibility changes above still stand,
            ' but the Wide Stiles preselection below is skipped.
            If Not QATranslate_IsTranslateAllowed(SourceWindow, 13) Then
                Exit Sub
            End If
            ' Repeats the first condition. The panel style is read through the question object so
            ' that each level can be null-checked before CurrentAnswerBackendName is used.
            If bTrns And (strUnitType = "Complete Unit" Or strUnitType = "Mull Kit" Or strUnitType = "Sash Only") And strModels = "Match Inswing Door Profile" Then
                Dim oQuestGroupUnit As QuestionGroup
                Dim oQuestPanelStyle As Question
                oQuestGroupUnit = SourceWindow.QuestionGroups("Unit")
                If Not oQuestGroupUnit Is Nothing Then
                    oQuestPanelStyle = oQuestGroupUnit.Questions("Panel Style")
                    If Not oQuestPanelStyle Is Nothing Then
                        If Not oQuestPanelStyle.CurrentAnswer Is Nothing Then
                            If oQuestPanelStyle.CurrentAnswerBackendName = "Wide Stiles" Then
                                If Not SourceDim.Answers("Wide Stiles") Is Nothing Then
                                    ' There is no Else branch, so other panel styles leave the
                                    ' existing answer untouched, and so does a missing "Wide
                                    ' Stiles" answer.
                                    SourceDim.CurrentAnswer = SourceDim.Answers("Wide Stiles")
                                End If
                            End If
                        End If
                    End If
                End If
            End If


        End If

    End Sub
End Class
