' Assigns position labels (Primary, Secondary, Least Active, Active Stat, Center Stat, Stat Stat)
' to a unit's panels for the PK combination reports, using configuration answers read from the
' topmost window. GetLSPanelType and GetLSPrimaryPanelSubUnitName_Test climb to that root window,
' read unit-level answers there, and then go through the sub-units of the window they were given.
' For each sub-unit they ask GetLSPanelType_Test for a type code from attribute lookup 149 or 150
' and GetLSPanelHinging for a one-letter hinge. Both helpers rebuild the unit hinge string through
' GetLSUnitHinging, which joins the ten sash operation answers, so those answers are read again on
' every call. All methods are Shared and keep no state between calls.
Partial Public Class CSSharedFunctions
    Inherits WeltaRia.VSAPKLibrary

#Region "PK Combination Reports"

    ''' <summary>
    ''' Returns the Panel Logical Position string.
    ''' </summary>
    ''' <param name="oW">Paradigm Window</param>
    ''' <returns>String</returns>
    ''' <remarks></remarks>
    Private Shared Function GetLSPanelType(ByVal oW As WeltaRia.Window)

        ' FirstOpSide holds the Primary Panel answer; when it is blank, an L or R hinge counts as
        ' primary on either side. Hinge is the unit's Hinging answer and is only compared with "S"
        ' in the stationary rules.
        Dim FirstOpSide, Hinge As String

        Dim LSPanelType As String = ""
        Dim LSPanelType1 As String = ""

        Dim ParentWindow As Window = oW

        ' Questions are read from the root window, but the sub-units come from oW itself; when oW
        ' has no parent it is its own root.
        Do Until ParentWindow.ParentWindow Is Nothing
            ParentWindow = CType(ParentWindow.ParentWindow, Window)
        Loop

        FirstOpSide = GetQuestionCurrentBackEndValue(ParentWindow, "Unit", "Primary Panel", True)
        Hinge = GetQuestionCurrentBackEndValue(ParentWindow, "Unit", "Hinging", True)
        Dim UnitType As String
        Dim subUnitType As String
        UnitType = GetQuestionCurrentBackEndValue(ParentWindow, "Unit", "Unit Type", True)
        subUnitType = GetQuestionCurrentBackEndValue(ParentWindow, "Unit", "Sub Unit Type", True)

        ' Decides between the Center Stat label and the other stationary labels further down.
        Dim bCenterStat As Boolean = CC_IsCenterStat(ParentWindow)

        ' Defaults to 1 when the layout question is absent; a one-wide unit forces Panel 1 in the
        ' Sash Only branch whatever the Sub Unit Type says.
        Dim iPanelsWide As Single = 1
        If Not ParentWindow.ParentWindowset.LayoutQuestions.Item("Number of Panels Wide") Is Nothing Then
            iPanelsWide = ParentWindow.ParentWindowset.LayoutQuestions.Item("Number of Panels Wide").CurrentFloatValue
        End If

        ' Uses the same unit-type test as GetLSPanelHinging, so the hinge letter and the type code
        ' both come from the sub-unit's own name here.
        If UnitType = "Complete Unit" Or UnitType = "Mull Kit" Or (UnitType = "Sash Only" And subUnitType = "All") Then
            ' Each matching rule overwrites LSPanelType, so the result is the label of the last
            ' sub-unit that matched. Example: Panel 1 MTG_ACT with hinge L and a blank Primary
            ' Panel gives Primary; Panel 2 INTRLCK_ACT is then skipped; Panel 3 STAT with hinge S
            ' on a unit that is not center stat and whose Hinging is not S replaces it with Active
            ' Stat.
            For Each oSU As AWindow In oW.SubUnits
                Dim sSubUnitName, sLSPanelType, sLSHinging As String
                sSubUnitName = oSU.SubUnitName
                sLSPanelType = GetLSPanelType_Test(ParentWindow, oSU)
                sLSHinging = GetLSPanelHinging(ParentWindow, oSU)
                ' Meeting panels count as Primary when the hinge letter agrees with the Primary
                ' Panel side, when the letter is A, or when Primary Panel is blank. They count as
                ' Secondary when the letter is on the opposite side, for example hinge R with
                ' "Left Panel - ISV".
                If sLSPanelType = "MTG_ACT" Or sLSPanelType = "MTG_PKT" Then
                    If (sLSHinging = "L" And (FirstOpSide = "Left Panel - ISV" Or FirstOpSide = "")) Or _
                            (sLSHinging = "R" And (FirstOpSide = "Right Panel - ISV" Or FirstOpSide = "")) Or _
                            (sLSHinging = "A") Then
                        LSPanelType1 = sSubUnitName & "/"
                        If LSPanelType1.Contains("/") AndAlso LSPanelType1.EndsWith("/") Then
                            LSPanelType1 = LSPanelType1.Substring(0, LSPanelType1.Length - 1)
                        End If
                        If LSPanelType1.Contains(sSubUnitName) Then
                            LSPanelType = "Primary"
                        End If
                    ElseIf (sLSHinging = "R" And FirstOpSide = "Left Panel - ISV") Or (sLSHinging = "L" And FirstOpSide = "Right Panel - ISV") Then
                        LSPanelType1 = sSubUnitName & "/"
                        If LSPanelType1.Contains("/") AndAlso LSPanelType1.EndsWith("/") Then
                            LSPanelType1 = LSPanelType1.Substring(0, LSPanelType1.Length - 1)
                        End If
                        If LSPanelType1.Contains(sSubUnitName) Then
                            LSPanelType = "Secondary"
                        End If
                    End If
                ElseIf sLSPanelType = "INTRLCK_ACT" Then
                    ' Least Active is only set while no earlier sub-unit has produced Primary or
                    ' Secondary, but a later Primary or Secondary still overwrites it.
                    If (sLSHinging = "L" Or sLSHinging = "R") And LSPanelType <> "Primary" And LSPanelType <> "Secondary" Then
                        LSPanelType1 = sSubUnitName & "/"
                        If LSPanelType1.Contains("/") AndAlso LSPanelType1.EndsWith("/") Then
                            LSPanelType1 = LSPanelType1.Substring(0, LSPanelType1.Length - 1)
                        End If
                        If LSPanelType1.Contains(sSubUnitName) Then
                            LSPanelType = "Least Active"
                        End If
                    End If
                ElseIf sLSPanelType.Contains("STAT") Then
                    If sLSHinging = "S" And bCenterStat = False And Hinge <> "S" Then
                        LSPanelType1 = sSubUnitName & "/"
                        If LSPanelType1.Contains("/") AndAlso LSPanelType1.EndsWith("/") Then
                            LSPanelType1 = LSPanelType1.Substring(0, LSPanelType1.Length - 1)
                        End If
                        If LSPanelType1.Contains(sSubUnitName) Then
                            LSPanelType = "Active Stat"
                        End If
                    ElseIf sLSHinging = "S" And bCenterStat = True Then
                        LSPanelType1 = sSubUnitName & "/"
                        If LSPanelType1.Contains("/") AndAlso LSPanelType1.EndsWith("/") Then
                            LSPanelType1 = LSPanelType1.Substring(0, LSPanelType1.Length - 1)
                        End If
                        If LSPanelType1.Contains(sSubUnitName) Then
                            LSPanelType = "Center Stat"
                        End If
                    ElseIf sLSHinging = "S" And Hinge = "S" Then
                        LSPanelType1 = sSubUnitName & "/"
                        If LSPanelType1.Contains("/") AndAlso LSPanelType1.EndsWith("/") Then
                            LSPanelType1 = LSPanelType1.Substring(0, LSPanelType1.Length - 1)
                        End If
                        If LSPanelType1.Contains(sSubUnitName) Then
                            LSPanelType = "Stat Stat"
                        End If
                    End If
                End If
            Next
        ElseIf UnitType = "Sash Only" Then
            Dim sPanelNumber As String = ""
            Dim sPrimarySubUnit As String = ""
            ' Maps the ordinal to a panel name. If Sub Unit Type is none of 1st to 10th and the
            ' unit is more than one panel wide, sPanelNumber stays "", and the lookup below runs
            ' with an empty panel key.
            If subUnitType = "1st" Or iPanelsWide = 1 Then sPanelNumber = "Panel 1" Else If subUnitType = "2nd" Then sPanelNumber = "Panel 2" Else If subUnitType = "3rd" Then sPanelNumber = "Panel 3" Else If subUnitType = "4th" Then sPanelNumber = "Panel 4" Else If subUnitType = "5th" Then sPanelNumber = "Panel 5" Else If subUnitType = "6th" Then sPanelNumber = "Panel 6" Else If subUnitType = "7th" Then sPanelNumber = "Panel 7" Else If subUnitType = "8th" Then sPanelNumber = "Panel 8" Else If subUnitType = "9th" Then sPanelNumber = "Panel 9" Else If subUnitType = "10th" Then sPanelNumber = "Panel 10"
            ' Reads that panel's sash operation answer and uses it whole as the hinge letter. This
            ' differs from GetLSPanelHinging, which takes one character out of the joined string.
            If subUnitType = "1st" Or iPanelsWide = 1 Then sPrimarySubUnit = GetQuestionCurrentBackEndValue(ParentWindow, "Unit", "1st Sash Operation", False) Else If subUnitType = "2nd" Then sPrimarySubUnit = GetQuestionCurrentBackEndValue(ParentWindow, "Unit", "2nd Sash Operation", False) Else If subUnitType = "3rd" Then sPrimarySubUnit = GetQuestionCurrentBackEndValue(ParentWindow, "Unit", "3rd Sash Operation", False) Else If subUnitType = "4th" Then sPrimarySubUnit = GetQuestionCurrentBackEndValue(ParentWindow, "Unit", "4th Sash Operation", False) Else If subUnitType = "5th" Then sPrimarySubUnit = GetQuestionCurrentBackEndValue(ParentWindow, "Unit", "5th Sash Operation", False) Else If subUnitType = "6th" Then sPrimarySubUnit = GetQuestionCurrentBackEndValue(ParentWindow, "Unit", "6th Sash Operation", False) Else If subUnitType = "7th" Then sPrimarySubUnit = GetQuestionCurrentBackEndValue(ParentWindow, "Unit", "7th Sash Operation", False) Else If subUnitType = "8th" Then sPrimarySubUnit = GetQuestionCurrentBackEndValue(ParentWindow, "Unit", "8th Sash Operation", False) Else If subUnitType = "9th" Then sPrimarySubUnit = GetQuestionCurrentBackEndValue(ParentWindow, "Unit", "9th Sash Operation", False) Else If subUnitType = "10th" Then sPrimarySubUnit = GetQuestionCurrentBackEndValue(ParentWindow, "Unit", "10th Sash Operation", False)
            Dim sStackingDirection As String = GetQuestionCurrentBackEndValue(ParentWindow, "Unit", "Stacking Direction", True)
            Dim sHinging As String = GetLSUnitHinging(ParentWindow)
            Dim sLSPanelType, sLSHinging As String
            ' Same lookup as GetLSPanelType_Test: table 149 unless stacking is "Stack to Center",
            ' table 150 otherwise. It is keyed by the joined hinge string and the chosen panel
            ' name.
            If sStackingDirection <> "Stack to Center" Then sLSPanelType = CommonConstants.PK_LookupAttribute(ParentWindow, "149", sHinging, sPanelNumber, "-") Else sLSPanelType = CommonConstants.PK_LookupAttribute(ParentWindow, "150", sHinging, sPanelNumber, "-")
            ' "Not Specified" matches none of the branches below, so in that case the method
            ' returns "".
            If Len(sLSPanelType) = 0 Then sLSPanelType = "Not Specified"
            sLSHinging = sPrimarySubUnit
            ' Applies the same rules as the sub-unit loop, once, for the chosen panel. LSPanelType
            ' is still "" here, so the Least Active guard always passes.
            If sLSPanelType = "MTG_ACT" Or sLSPanelType = "MTG_PKT" Then
                If (sLSHinging = "L" And (FirstOpSide = "Left Panel - ISV" Or FirstOpSide = "")) Or _
                        (sLSHinging = "R" And (FirstOpSide = "Right Panel - ISV" Or FirstOpSide = "")) Or _
                        (sLSHinging = "A") Then
                    LSPanelType1 = sPanelNumber & "/"
                    If LSPanelType1.Contains("/") AndAlso LSPanelType1.EndsWith("/") Then
                        LSPanelType1 = LSPanelType1.Substring(0, LSPanelType1.Length - 1)
                    End If
                    If LSPanelType1.Contains(sPanelNumber) Then
                        LSPanelType = "Primary"
                    End If
                ElseIf (sLSHinging = "R" And FirstOpSide = "Left Panel - ISV") Or (sLSHinging = "L" And FirstOpSide = "Right Panel - ISV") Then
                    LSPanelType1 = sPanelNumber & "/"
                    If LSPanelType1.Contains("/") AndAlso LSPanelType1.EndsWith("/") Then
                        LSPanelType1 = LSPanelType1.Substring(0, LSPanelType1.Length - 1)
                    End If
                    If LSPanelType1.Contains(sPanelNumber) Then
                        LSPanelType = "Secondary"
                    End If
                End If
            ElseIf sLSPanelType = "INTRLCK_ACT" Then
                If (sLSHinging = "L" Or sLSHinging = "R") And LSPanelType <> "Primary" And LSPanelType <> "Secondary" Then
                    LSPanelType1 = sPanelNumber & "/"
                    If LSPanelType1.Contains("/") AndAlso LSPanelType1.EndsWith("/") Then
                        LSPanelType1 = LSPanelType1.Substring(0, LSPanelType1.Length - 1)
                    End If
                    If LSPanelType1.Contains(sPanelNumber) Then
                        LSPanelType = "Least Active"
                    End If
                End If
            ElseIf sLSPanelType.Contains("STAT") Then
                If sLSHinging = "S" And bCenterStat = False And Hinge <> "S" Then
                    LSPanelType1 = sPanelNumber & "/"
                    If LSPanelType1.Contains("/") AndAlso LSPanelType1.EndsWith("/") Then
                        LSPanelType1 = LSPanelType1.Substring(0, LSPanelType1.Length - 1)
                    End If
                    If LSPanelType1.Contains(sPanelNumber) Then
                        LSPanelType = "Active Stat"
                    End If
                ElseIf sLSHinging = "S" And bCenterStat = True Then
                    LSPanelType1 = sPanelNumber & "/"
                    If LSPanelType1.Contains("/") AndAlso LSPanelType1.EndsWith("/") Then
                        LSPanelType1 = LSPanelType1.Substring(0, LSPanelType1.Length - 1)
                    End If
                    If LSPanelType1.Contains(sPanelNumber) Then
                        LSPanelType = "Center Stat"
                    End If
                ElseIf sLSHinging = "S" And Hinge = "S" Then
                    LSPanelType1 = sPanelNumber & "/"
                    If LSPanelType1.Contains("/") AndAlso LSPanelType1.EndsWith("/") Then
                        LSPanelType1 = LSPanelType1.Substring(0, LSPanelType1.Length - 1)
                    End If
                    If LSPanelType1.Contains(sPanelNumber) Then
                        LSPanelType = "Stat Stat"
                    End If
                End If
            End If

        End If

        ' Returns "" when the unit type fits neither branch or when no rule fired.
        Return LSPanelType

    End Function

#End Region

#Region "PK Combination Reports"

    ''' <summary>
    ''' Returns the Panel Logical Position string.
    ''' </summary>
    ''' <param name="oW">Paradigm Window</param>
    ''' <returns>String</returns>
    ''' <remarks></remarks>
    Private Shared Function GetLSPrimaryPanelSubUnitName_Test(ByVal oW As WeltaRia.Window)

        ' Primary Panel answer read from the root window; blank allows either L or R to qualify
        ' below.
        Dim FirstOpSide As String

        Dim PrimarySubUnitName As String = ""

        Dim ParentWindow As Window = oW

        Do Until ParentWindow.ParentWindow Is Nothing
            ParentWindow = CType(ParentWindow.ParentWindow, Window)
        Loop

        FirstOpSide = GetQuestionCurrentBackEndValue(ParentWindow, "Unit", "Primary Panel", True)
        ' Only MTG_ACT panels are considered (MTG_PKT is not), and their hinge is only fetched for
        ' those. Each match replaces the stored name, so the last qualifying sub-unit wins, and ""
        ' is returned when none qualifies.
        For Each oSU As AWindow In oW.SubUnits
            Dim sSubUnitName, sLSPanelType, sLSHinging As String
            sSubUnitName = oSU.SubUnitName
            sLSPanelType = GetLSPanelType_Test(ParentWindow, oSU)
            If sLSPanelType = "MTG_ACT" Then
                sLSHinging = GetLSPanelHinging(ParentWindow, oSU)
                If (sLSHinging = "L" And (FirstOpSide = "Left Panel - ISV" Or FirstOpSide = "")) Or _
                        (sLSHinging = "R" And (FirstOpSide = "Right Panel - ISV" Or FirstOpSide = "")) Or _
                        (sLSHinging = "A") Then
                    PrimarySubUnitName = sSubUnitName & "/"
                End If
            End If
        Next

        ' Drops the trailing slash added on a match, for example "Panel 2/" becomes "Panel 2". An
        ' empty result passes through unchanged.
        If PrimarySubUnitName.Contains("/") AndAlso PrimarySubUnitName.EndsWith("/") Then
            PrimarySubUnitName = PrimarySubUnitName.Substring(0, PrimarySubUnitName.Length - 1)
        End If

        Return PrimarySubUnitName

    End Function

#End Region

#Region "PK Combination Reports"

    ''' <summary>
    ''' Returns the Panel Logical Position (for a single panel).
    ''' </summary>
    ''' <param name="oParentWindow">Paradigm Parent Window</param>
    ''' <param name="oPanel">Paradigm Panel</param>
    ''' <returns>String</returns>
    ''' <remarks></remarks>
    Private Shared Function GetLSPanelType_Test(ByVal oParentWindow As WeltaRia.Window, ByVal oPanel As WeltaRia.AWindow)

        ' The sub-unit name is the panel key in the lookup, so the result depends on both the
        ' panel and the whole unit's joined hinge pattern.
        Dim sLSPanelType As String
        Dim sPanelNumber As String = oPanel.SubUnitName
        ' The stacking direction chooses the lookup table: 150 for "Stack to Center", 149 for
        ' anything else, including a blank answer.
        Dim sStackingDirection As String = GetQuestionCurrentBackEndValue(oParentWindow, "Unit", "Stacking Direction", True)
        Dim sHinging As String = GetLSUnitHinging(oParentWindow)
        If sStackingDirection <> "Stack to Center" Then sLSPanelType = CommonConstants.PK_LookupAttribute(oParentWindow, "149", sHinging, sPanelNumber, "-") Else sLSPanelType = CommonConstants.PK_LookupAttribute(oParentWindow, "150", sHinging, sPanelNumber, "-")
        ' An empty lookup result becomes "Not Specified", so callers never receive "".
        If Len(sLSPanelType) = 0 Then sLSPanelType = "Not Specified"

        Return sLSPanelType

    End Function

#End Region

#Region "PK Combination Reports"

    ''' <summary>
    ''' Returns the Unit Hinge.
    ''' </summary>
    ''' <param name="oParentWindow">Paradigm Parent Window</param>
    ''' <returns>String</returns>
    ''' <remarks></remarks>
    Private Shared Function GetLSUnitHinging(ByVal oParentWindow As WeltaRia.AWindow)

        ' Position n of the result holds panel n's letter only when every earlier answer is
        ' exactly one character long.
        Dim sUnitHinging As String = ""

        ' Joins the ten sash operation answers in order. Example: answers L, S, R and seven blanks
        ' give "LSR".
        sUnitHinging = GetQuestionCurrentBackEndValue(oParentWindow, "Unit", "1st Sash Operation", False)
        sUnitHinging += GetQuestionCurrentBackEndValue(oParentWindow, "Unit", "2nd Sash Operation", False)
        sUnitHinging += GetQuestionCurrentBackEndValue(oParentWindow, "Unit", "3rd Sash Operation", False)
        sUnitHinging += GetQuestionCurrentBackEndValue(oParentWindow, "Unit", "4th Sash Operation", False)
        sUnitHinging += GetQuestionCurrentBackEndValue(oParentWindow, "Unit", "5th Sash Operation", False)
        sUnitHinging += GetQuestionCurrentBackEndValue(oParentWindow, "Unit", "6th Sash Operation", False)
        sUnitHinging += GetQuestionCurrentBackEndValue(oParentWindow, "Unit", "7th Sash Operation", False)
        sUnitHinging += GetQuestionCurrentBackEndValue(oParentWindow, "Unit", "8th Sash Operation", False)
        sUnitHinging += GetQuestionCurrentBackEndValue(oParentWindow, "Unit", "9th Sash Operation", False)
        sUnitHinging += GetQuestionCurrentBackEndValue(oParentWindow, "Unit", "10th Sash Operation", False)

        Return sUnitHinging

    End Function

#End Region

#Region "PK Combination Reports"

    ''' <summary>
    ''' Returns the Panel Hinge.
    ''' </summary>
    ''' <param name="oParentWindow">Paradigm Parent Window</param>
    ''' <returns>String</returns>
    ''' <remarks></remarks>
    Private Shared Function GetLSPanelHinging(ByVal oParentWindow As WeltaRia.AWindow, ByVal oSubUnit As WeltaRia.AWindow)
        ' The result stays "" unless a "Panel N" name is found and the hinge string is long
        ' enough.
        Dim sPanelHinging As String = ""
        Dim sPanelOperation As String = ""

        ' Rebuilds the joined hinge string for every call, so that string and the unit answers are
        ' read once per sub-unit.
        Dim sUnitHinging As String = GetLSUnitHinging(oParentWindow)
        Dim sUnitType As String
        sUnitType = GetQuestionCurrentBackEndValue(oParentWindow, "Unit", "Unit Type", True)
        Dim sSubUnitType As String
        sSubUnitType = GetQuestionCurrentBackEndValue(oParentWindow, "Unit", "Sub Unit Type", True)
        ' Complete Unit, Mull Kit and Sash Only with "All" use the sub-unit's own name. Other Sash
        ' Only types derive the name from Sub Unit Type, and a blank is treated as 1st. Any other
        ' unit type leaves the name "".
        If sUnitType = "Complete Unit" Or sUnitType = "Mull Kit" Or (sUnitType = "Sash Only" And sSubUnitType = "All") Then
            sPanelOperation = oSubUnit.SubUnitName
        ElseIf sUnitType = "Sash Only" Then
            If sSubUnitType = "1st" Or sSubUnitType = "" Then sPanelOperation = "Panel 1" Else If sSubUnitType = "2nd" Then sPanelOperation = "Panel 2" Else If sSubUnitType = "3rd" Then sPanelOperation = "Panel 3" Else If sSubUnitType = "4th" Then sPanelOperation = "Panel 4" Else If sSubUnitType = "5th" Then sPanelOperation = "Panel 5" Else If sSubUnitType = "6th" Then sPanelOperation = "Panel 6" Else If sSubUnitType = "7th" Then sPanelOperation = "Panel 7" Else If sSubUnitType = "8th" Then sPanelOperation = "Panel 8" Else If sSubUnitType = "9th" Then sPanelOperation = "Panel 9" Else If sSubUnitType = "10th" Then sPanelOperation = "Panel 10"
        End If
        Dim iIndex As Integer
        ' Only names of the form "Panel N" with a numeric N are used; any other sub-unit name
        ' yields "".
        If sPanelOperation.Contains("Panel ") AndAlso IsNumeric(Replace(sPanelOperation, "Panel ", "")) Then
            ' Relies on implicit string-to-Integer conversion of the digits, which is why the
            ' IsNumeric check comes first.
            iIndex = Replace(sPanelOperation, "Panel ", "")
            ' Guards against panels beyond the joined string. With "LSR", Panel 2 gives "S" and
            ' Panel 4 gives "".
            If sUnitHinging.Length >= iIndex Then
                sPanelHinging = sUnitHinging.Substring(iIndex - 1, 1)
            End If
        End If
        Return sPanelHinging

    End Function

#End Region

End Class
