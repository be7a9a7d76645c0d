' Works out which connector sits on each side of a lift-and-slide, multi-slide or folding panel,
' and from that how far the glass is inset from the panel edges. The left and right connector
' functions pick a connector from the product name, the unit hinging, the panel's own hinging, a
' panel type code and the panel name. The side glass offsets pass that connector to
' CSGetConnectorSideGlassOffset, and the head and sill offsets use fixed amounts for each product.
' The panel-to-glass and glass-to-panel conversions subtract or add the same pair of offsets, so
' each pair undoes the other.
Imports System.Linq
Imports WeltaRia.VSACommon
Imports ADO = ZALDETIA.DataLibrary.ADOFunctions

Partial Public Class WindowDimensionFiltering_LiftAndSlide
    Inherits VSAPKLibrary
    Private Function CSGetPanelRightConnector(ByVal SourcePanel As AWindow, ByVal strPanelType As String) As CSConnectorTypes

        ' Stays 0 when there is no parent windowset or no "Number of Panels Wide" question, so the
        ' "A" hinging branches that test for 4 or 2 panels cannot match.
        Dim fPanelCount As Single
        If Not SourcePanel.ParentWindowset Is Nothing Then
            If Not SourcePanel.ParentWindowset.LayoutQuestions("Number of Panels Wide") Is Nothing Then
                fPanelCount = SourcePanel.ParentWindowset.LayoutQuestions("Number of Panels Wide").CurrentFloatValue
            End If
        End If

        Dim returnValue As CSConnectorTypes = CSConnectorTypes.NotSpecified
        Dim strHand As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourcePanel.ParentWindow, "Unit", "Hinging")
        Dim strPanelName As String = SourcePanel.SubUnitName
        ' Panels may be named "Slab n"; renaming them, for example "Slab 3" to "Panel 3", lets
        ' them match the "Panel n" cases below.
        strPanelName = Replace(strPanelName, "Slab", "Panel")
        Dim strPanelHand As String = GetPanelHinging(SourcePanel)

        Dim ProductName As String = CSSharedFunctions.CustomString("ReturnWindowProductName", Nothing, SourcePanel)
        ' Comparison binds tighter than Or, so this is true when the product is either of the two
        ' sliding doors.
        If True = (ProductName = "Lift and Slide Door") Or (ProductName = "Multi Slide Door") Then
            'case for two LHO panels
            If strPanelHand = "L" Then
                ' A left-hinged panel gets a male centermeet on its right only when it is a
                ' meeting panel; interlock and pocket panels get side-by-side.
                Select Case strPanelType
                    Case "INTRLCK_ACT", "PKT"
                        returnValue = CSConnectorTypes.SideBySide
                    Case "MTG_PKT", "MTG_ACT"
                        returnValue = CSConnectorTypes.MaleCentermeet
                End Select
                'case for two RHO panels
            ElseIf strPanelHand = "R" Then
                ' A right-hinged panel of any listed active or pocket type is side-by-side on its
                ' right.
                Select Case strPanelType
                    Case "INTRLCK_ACT", "PKT", "MTG_PKT", "MTG_ACT"
                        returnValue = CSConnectorTypes.SideBySide
                End Select
            ElseIf Not (strHand = "AAAA" Or strHand = "AA" Or strHand = "RAAL" Or strHand = "RL" Or strPanelHand = "A" Or strHand = "RL-PL" Or strHand = "RL-PR") Then
                Select Case strPanelType
                    Case "INTRLK_STAT", "CTR_STAT", "MTG_STAT"
                        returnValue = CSConnectorTypes.SideBySide
                    Case "END_STAT"
                        ' The end stationary panel in position 1 is side-by-side on its right, and
                        ' an end stationary panel anywhere else meets its neighbour with a female
                        ' centermeet.
                        If strPanelName = "Panel 1" Then
                            returnValue = CSConnectorTypes.SideBySide
                        Else
                            returnValue = CSConnectorTypes.FemaleCentermeet
                        End If
                    Case "MTG_STAT_END", "SGLWD_STAT"
                        returnValue = CSConnectorTypes.FemaleCentermeet
                End Select
            ElseIf (strHand = "AAAA" Or strHand = "RAAL") Or ((strPanelHand = "A") And fPanelCount = 4) Then
                ' In four-panel active layouts the connectors alternate, so "Panel 2" gets a male
                ' centermeet and "Panel 4" a female one; a name outside Panel 1 to 4 keeps
                ' NotSpecified.
                Select Case strPanelName
                    Case "Panel 1"
                        returnValue = CSConnectorTypes.SideBySide
                    Case "Panel 2"
                        returnValue = CSConnectorTypes.MaleCentermeet
                    Case "Panel 3"
                        returnValue = CSConnectorTypes.SideBySide
                    Case "Panel 4"
                        returnValue = CSConnectorTypes.FemaleCentermeet
                End Select
            ElseIf (strHand = "AA" Or strHand = "RL") Or ((strPanelHand = "A") And fPanelCount = 2) Or strHand = "RL-PL" Or strHand = "RL-PR" Then
                ' In two-panel active layouts only Panel 1 and Panel 2 are given a connector.
                Select Case strPanelName
                    Case "Panel 1"
                        returnValue = CSConnectorTypes.SideBySide
                    Case "Panel 2"
                        returnValue = CSConnectorTypes.FemaleCentermeet
                End Select
            End If
        ElseIf True = (ProductName = "Folding Door") Or (ProductName = "Folding Window") Then
            Dim strLeftPanels As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourcePanel.ParentWindow, "Unit", "Number Of Left Panels")
            Dim strRightPanels As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourcePanel.ParentWindow, "Unit", "Number Of Right Panels")
            ' Non-numeric answers become "0" so that the string-to-number comparisons below
            ' convert without error.
            If Not IsNumeric(strLeftPanels) Then strLeftPanels = "0"
            If Not IsNumeric(strRightPanels) Then strRightPanels = "0"
            Dim nPanelNum As Integer = 0
            ' "Panel 3" yields 3; a name without a numeric suffix leaves 0.
            If strPanelName.Contains("Panel ") AndAlso IsNumeric(strPanelName.Replace("Panel ", "")) Then nPanelNum = strPanelName.Replace("Panel ", "")
            Select Case strPanelType
                Case "END_STAT"
                    returnValue = CSConnectorTypes.SideBySide
                Case "MTG_ACT"
                    ' The string is compared numerically; a left-hinged meeting panel with right
                    ' panels "2" gets a male centermeet, and with "0" gets a female one.
                    If strPanelHand = "L" And strRightPanels > 0 Then
                        returnValue = CSConnectorTypes.MaleCentermeet
                    ElseIf strPanelHand = "L" Then
                        returnValue = CSConnectorTypes.FemaleCentermeet
                    Else
                        returnValue = CSConnectorTypes.SideBySide
                    End If
                Case "INTRLCK_ACT"
                    returnValue = CSConnectorTypes.SideBySide
            End Select
        End If

        Return returnValue
    End Function
    Private Function CSGetPanelLeftConnector(ByVal SourcePanel As AWindow, ByVal strPanelType As String) As CSConnectorTypes

        Dim fPanelCount As Single
        If Not SourcePanel.ParentWindowset Is Nothing Then
            If Not SourcePanel.ParentWindowset.LayoutQuestions("Number of Panels Wide") Is Nothing Then
                fPanelCount = SourcePanel.ParentWindowset.LayoutQuestions("Number of Panels Wide").CurrentFloatValue
            End If
        End If

        ' Stays NotSpecified for products and type codes that no branch below handles.
        Dim returnValue As CSConnectorTypes = CSConnectorTypes.NotSpecified
        Dim strHand As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourcePanel.ParentWindow, "Unit", "Hinging")
        Dim strPrim As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourcePanel.ParentWindow, "Unit", "Primary Panel")
        Dim strPanelName As String = SourcePanel.SubUnitName
        strPanelName = Replace(strPanelName, "Slab", "Panel")
        Dim strPanelHand As String = GetPanelHinging(SourcePanel)

        Dim ProductName As String = CSSharedFunctions.CustomString("ReturnWindowProductName", Nothing, SourcePanel.ParentWindow)
        If True = (ProductName = "Lift and Slide Door") Or (ProductName = "Multi Slide Door") Then
            'case for two LHO panels
            If strPanelHand = "L" Then
                ' Mirrors the right side: a left-hinged panel is side-by-side on its left for
                ' every listed type.
                Select Case strPanelType
                    Case "INTRLCK_ACT", "PKT", "MTG_PKT", "MTG_ACT"
                        returnValue = CSConnectorTypes.SideBySide
                End Select
                'case for two RHO panels
            ElseIf strPanelHand = "R" Then
                ' A right-hinged meeting panel has a female centermeet on its left; INTRLCK_ACT is
                ' not listed, so that type keeps NotSpecified here.
                Select Case strPanelType
                    Case "MTG_PKT", "MTG_ACT"
                        returnValue = CSConnectorTypes.FemaleCentermeet
                    Case "PKT"
                        returnValue = CSConnectorTypes.SideBySide
                End Select
            ElseIf Not (strHand = "AAAA" Or strHand = "AA" Or strHand = "RAAL" Or strHand = "RL" Or strPanelHand = "A" Or strHand = "RL-PL" Or strHand = "RL-PR") Then
                Select Case strPanelType
                    Case "INTRLK_STAT", "CTR_STAT", "MTG_STAT"
                        returnValue = CSConnectorTypes.SideBySide
                    Case "END_STAT"
                        ' The reverse of the right-side rule: the end stationary Panel 1 has its
                        ' female centermeet on the left, and the other end panels are
                        ' side-by-side.
                        If strPanelName = "Panel 1" Then
                            returnValue = CSConnectorTypes.FemaleCentermeet
                        Else
                            returnValue = CSConnectorTypes.SideBySide
                        End If
                    Case "MTG_STAT_END", "SGLWD_STAT"
                        returnValue = CSConnectorTypes.FemaleCentermeet
                End Select
            ElseIf (strHand = "AAAA" Or strHand = "RAAL") Or ((strPanelHand = "A") And fPanelCount = 4) Then
                ' The reverse of the right-side four-panel pattern, so every panel that was
                ' side-by-side on its right has a female centermeet on its left.
                Select Case strPanelName
                    Case "Panel 1"
                        returnValue = CSConnectorTypes.FemaleCentermeet
                    Case "Panel 2"
                        returnValue = CSConnectorTypes.SideBySide
                    Case "Panel 3"
                        returnValue = CSConnectorTypes.FemaleCentermeet
                    Case "Panel 4"
                        returnValue = CSConnectorTypes.SideBySide
                End Select
            ElseIf (strHand = "AA" Or strHand = "RL") Or ((strPanelHand = "A") And fPanelCount = 2) Or strHand = "RL-PL" Or strHand = "RL-PR" Then
                Select Case strPanelName
                    Case "Panel 1"
                        returnValue = CSConnectorTypes.FemaleCentermeet
                    Case "Panel 2"
                        returnValue = CSConnectorTypes.SideBySide
                End Select
            End If
        ElseIf True = (ProductName = "Folding Door") Or (ProductName = "Folding Window") Then

            ' Folding panels default to side-by-side on the left, so type codes not listed below
            ' keep that value rather than NotSpecified.
            returnValue = CSConnectorTypes.SideBySide

            Dim strLeftPanels As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourcePanel.ParentWindow, "Unit", "Number Of Left Panels")
            Dim strRightPanels As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourcePanel.ParentWindow, "Unit", "Number Of Right Panels")
            If Not IsNumeric(strLeftPanels) Then strLeftPanels = "0"
            If Not IsNumeric(strRightPanels) Then strRightPanels = "0"
            Dim nPanelNum As Integer = 0
            If strPanelName.Contains("Panel ") AndAlso IsNumeric(strPanelName.Replace("Panel ", "")) Then nPanelNum = strPanelName.Replace("Panel ", "")
            Select Case strPanelType
                Case "END_STAT"
                    returnValue = CSConnectorTypes.SideBySide
                Case "MTG_ACT"
                    ' Checked in order: a right-hinged meeting panel is female when any left
                    ' panels exist or when it is Panel 1; a left-hinged Panel 1 is female only
                    ' when left panels is exactly 1, so with left panels "2" it falls through to
                    ' side-by-side.
                    If strPanelHand = "R" And strLeftPanels > 0 Then
                        returnValue = CSConnectorTypes.FemaleCentermeet
                    ElseIf strPanelHand = "R" And nPanelNum = 1 Then
                        returnValue = CSConnectorTypes.FemaleCentermeet
                    ElseIf strPanelHand = "L" And nPanelNum = 1 And strLeftPanels = 1 Then
                        returnValue = CSConnectorTypes.FemaleCentermeet
                    Else
                        returnValue = CSConnectorTypes.SideBySide
                    End If
                Case "INTRLCK_ACT"
                    returnValue = CSConnectorTypes.SideBySide
            End Select
        End If

        Return returnValue
    End Function
    Private Function CSGetPanelSillGlassOffset(ByVal SourcePanel As AWindow) As Single
        ' Products other than the four named keep a sill offset of 0.
        Dim returnValue As Single = 0

        Dim productName As String = CSSharedFunctions.CustomString("ReturnWindowProductName", Nothing, SourcePanel)
        If productName = "Lift and Slide Door" Then
            ' An interior lift-and-slide door keeps 0 at the sill, unlike the head offset, which
            ' is 3.625 regardless.
            If Not CSSharedFunctions.CC_IsInteriorDoor(SourcePanel) Then
                returnValue = 3.625
            End If
        ElseIf productName = "Multi Slide Door" Then
            ' Follows the bottom rail, so a rail width of 4 gives a sill offset of 3.5.
            returnValue = GetOverallBottomRailWidth(SourcePanel) - 0.5
        ElseIf productName = "Folding Door" Then
            returnValue = 7.0625
        ElseIf productName = "Folding Window" Then
            Dim tmpWin As Window = SourcePanel
            ' Climbs to the topmost window, because the "Sash Material" question is read at unit
            ' level.
            While Not tmpWin.ParentWindow Is Nothing
                tmpWin = tmpWin.ParentWindow
            End While
            Dim strSashMaterial As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(tmpWin, "Unit", "Sash Material")
            If strSashMaterial = "Extruded" Then
                ' Extruded sashes give 2.328125; any other material gives 2.5.
                returnValue = 2.21875 + 0.109375
            Else
                returnValue = 2.5
            End If
        End If

        Return returnValue
    End Function
    Private Function CSGetPanelHeadGlassOffset(ByVal SourcePanel As AWindow) As Single
        Dim returnValue As Single = 0

        Dim productName As String = CSSharedFunctions.CustomString("ReturnWindowProductName", Nothing, SourcePanel)
        If productName = "Lift and Slide Door" Then
            returnValue = 3.625
        ElseIf productName = "Multi Slide Door" Then
            ' Follows the top rail, so a rail width of 4.5 gives a head offset of 4.
            returnValue = GetOverallTopRailWidth(SourcePanel) - 0.5
        ElseIf productName = "Folding Door" Then
            returnValue = 3.546875 + 0.484375 ' 4.03125
        ElseIf productName = "Folding Window" Then
            ' Same top-level lookup and the same two values as the sill, so a folding window's
            ' head and sill offsets are always equal.
            Dim tmpWin As Window = SourcePanel
            While Not tmpWin.ParentWindow Is Nothing
                tmpWin = tmpWin.ParentWindow
            End While
            Dim strSashMaterial As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(tmpWin, "Unit", "Sash Material")
            If strSashMaterial = "Extruded" Then
                returnValue = 2.21875 + 0.109375
            Else
                returnValue = 2.5
            End If
        End If

        Return returnValue
    End Function
    Private Function CSGetPanelNumber(ByVal SourcePanel As AWindow) As Integer
        ' Returns the panel's 1-based position among its parent's Panels subunits.
        Return SourcePanel.ParentWindow.SubUnits.GetByType(SubUnitTypes.Panels).IndexOf(SourcePanel) + 1
    End Function
    Private Function CSGetPanelGlassWidthDimension(ByVal SourcePanel As AWindow) As Dimension
        Dim returnValue As Dimension = SourcePanel.Dimensions("Glass Width")

        ' When the panel has no "Glass Width" of its own, its subunits are searched depth first
        ' and the first one found is returned.
        If returnValue Is Nothing Then
            For Each tmpPanel As Window In SourcePanel.SubUnits
                returnValue = CSGetPanelGlassWidthDimension(tmpPanel)
                If Not returnValue Is Nothing Then Exit For
            Next
        Else
            ' Rounding uses the product name of the window the dimension was found on, and is
            ' applied to the returned Dimension's Value with 1/32 passed to MathHelpers.Round.
            If returnValue.BackendName = "Glass Width" Then
                Dim strProductName As String = CSSharedFunctions.CustomString("ReturnWindowProductName", Nothing, SourcePanel)
                If strProductName <> "Folding Door" And strProductName <> "Folding Window" And strProductName <> "Multi Slide Door" Then
                    returnValue.Value = SharedLibrary.MathHelpers.Round(returnValue.Value, 1 / 32)
                End If
            End If
        End If

        Return returnValue
    End Function
    Private Function CSGetPanelGlassHeightDimension(ByVal SourcePanel As AWindow) As Dimension
        Return SourcePanel.Dimensions("Glass Height")
    End Function
    Private Function CSGetGlassWidthFromPanelWidth(ByVal SourcePanel As AWindow, ByVal PanelWidth As Single) As Single
        ' The panel type is resolved once and shared by both side offsets so they use the same
        ' code.
        Dim type As String = GetPanelType(SourcePanel)
        ' A 40 wide panel with offsets of 2 on the left and 1.5 on the right gives glass 36.5.
        Return PanelWidth - (CSGetPanelLeftSideGlassOffset(SourcePanel, type) + CSGetPanelRightSideGlassOffset(SourcePanel, type))
    End Function
    Private Function CSGetGlassHeightFromPanelHeight(ByVal SourcePanel As AWindow, ByVal PanelHeight As Single) As Single
        ' The head and sill offsets are subtracted together, so a Lift and Slide exterior panel
        ' loses 7.25 in height.
        Return PanelHeight - (CSGetPanelSillGlassOffset(SourcePanel) + CSGetPanelHeadGlassOffset(SourcePanel))
    End Function
    Private Function CSGetPanelWidthFromGlassWidth(ByVal SourcePanel As AWindow, ByVal fGlassWidth As Single) As Single
        Dim type As String = GetPanelType(SourcePanel)
        ' The inverse of CSGetGlassWidthFromPanelWidth: glass 36.5 with offsets 2 and 1.5 gives
        ' panel 40.
        Return fGlassWidth + CSGetPanelLeftSideGlassOffset(SourcePanel, type) + CSGetPanelRightSideGlassOffset(SourcePanel, type)
    End Function
    Private Function CSGetPanelHeightFromGlassHeight(ByVal SourcePanel As AWindow, ByVal fGlassHeight As Single) As Single
        Return fGlassHeight + CSGetPanelSillGlassOffset(SourcePanel) + CSGetPanelHeadGlassOffset(SourcePanel)
    End Function

    Private Function CSGetPanelLeftSideGlassOffset(ByVal SourcePanel As AWindow) As Single
        ' Overloads without a type code resolve it with GetPanelType and then delegate to the
        ' typed version.
        Return CSGetPanelLeftSideGlassOffset(SourcePanel, GetPanelType(SourcePanel))
    End Function
    Private Function CSGetPanelLeftSideGlassOffset(ByVal SourcePanel As AWindow, ByVal strPanelType As String) As Single
        Return CSGetConnectorSideGlassOffset(SourcePanel, CSGetPanelLeftConnector(SourcePanel, strPanelType))
    End Function
    Private Function CSGetPanelRightSideGlassOffset(ByVal SourcePanel As AWindow) As Single
        Return CSGetPanelRightSideGlassOffset(SourcePanel, GetPanelType(SourcePanel))
    End Function
    Private Function CSGetPanelRightSideGlassOffset(ByVal SourcePanel As AWindow, ByVal strPanelType As String) As Single
        ' The right connector chosen above is the only input that differs from the left offset.
        Return CSGetConnectorSideGlassOffset(SourcePanel, CSGetPanelRightConnector(SourcePanel, strPanelType))
    End Function

    Private Function CSGetPanelRightConnector(ByVal SourcePanel As AWindow) As CSConnectorTypes
        Return CSGetPanelRightConnector(SourcePanel, GetPanelType(SourcePanel))
    End Function

    Private Function CSGetPanelLeftConnector(ByVal SourcePanel As AWindow) As CSConnectorTypes
        Return CSGetPanelLeftConnector(SourcePanel, GetPanelType(SourcePanel))
    End Function
    Private Function CSGetPanelHeightFromFrameHeight(ByVal ParentWindow As AWindow)
        ' The frame's head and sill panel offsets are subtracted from the parent window's height.
        Return ParentWindow.Height - (CSGetFrameHeadPanelOffset(ParentWindow) + CSGetFrameSillPanelOffset(ParentWindow))
    End Function
End Class ' WindowDimensionFiltering_LiftAndSlide
