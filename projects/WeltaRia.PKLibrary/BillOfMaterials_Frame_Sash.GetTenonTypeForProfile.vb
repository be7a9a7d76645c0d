' Decides which side of a shared astragal takes the tenon, returning "Left", "Right" or "None". A
' digit at the end of the astragal assembly's name picks two neighbouring sub-units. Table lookups
' keyed on the unit's operation and hinging answers then show whether each neighbour's adjoining
' stile is a lock stile. Profiles other than "2783" return "None".
Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic
Imports TormeVex

Partial Public Class BillOfMaterials_Frame_Sash
    Inherits WeltaRia.VSAPKLibrary

#Region "Tenon Type Related"


    Private Function GetTenonTypeForProfile(ByVal oWindow As AWindow, ByVal oAstragalAssembly As CommonLibrary.MultilevelBom, ByVal strProfile As String)
        Dim CurrentMember As String = "None"

        Select Case strProfile
            Case "2783" 'shared lock stile
                Dim iAstragalPosition As String = 0
                ' Only the last character is read, so a name ending "2" or "12" gives position 2.
                ' A non-digit ending leaves 0, which matches no left sub-unit and so yields
                ' "None".
                If IsNumeric(oAstragalAssembly.Name.Substring(oAstragalAssembly.Name.Length - 1, 1)) Then
                    iAstragalPosition = CInt(oAstragalAssembly.Name.Substring(oAstragalAssembly.Name.Length - 1, 1))
                End If
                Dim Top3 As String = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Operation", True)
                Dim HingingType As String = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Hinging", True)
                Dim SideLiteOP As String = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Sidelite Operation", True)

                Dim oLeftSideLite As WeltaRia.AWindow = Nothing
                Dim oRightSideLite As WeltaRia.AWindow = Nothing
                Dim counter As Integer = 0
                ' Sub-units are counted from 1: position 2 makes the second sub-unit the left
                ' neighbour and the third the right.
                For Each oSubUnit As WeltaRia.AWindow In oWindow.SubUnits.GetByType(SubUnitTypes.SubUnit)
                    counter += 1
                    If counter = iAstragalPosition Then
                        oLeftSideLite = oSubUnit
                    End If
                    If counter = iAstragalPosition + 1 Then
                        oRightSideLite = oSubUnit
                    End If
                Next


                ' If either neighbour is missing, for example a position at the last sub-unit, the
                ' result stays "None".
                If Not oLeftSideLite Is Nothing And Not oRightSideLite Is Nothing Then
                    Dim LeftSideLiteOP As String = PK_LookupAttribute(oWindow, "202", HingingType, oLeftSideLite.SubUnitName, Top3)
                    Dim RightSideLiteOP As String = PK_LookupAttribute(oWindow, "202", HingingType, oRightSideLite.SubUnitName, Top3)

                    Dim rightProfOnLeftSide As String = ""
                    Dim leftProfOnRightSide As String = ""

                    ' The table-268 stile is read only for a side whose table-202 value is "S";
                    ' otherwise the empty string never equals "Lock Stile".
                    If LeftSideLiteOP = "S" Then
                        rightProfOnLeftSide = PK_LookupAttribute(oWindow, "268", Top3, HingingType & "-" & oLeftSideLite.SubUnitName, "Right Stile")
                    End If
                    If RightSideLiteOP = "S" Then
                        leftProfOnRightSide = PK_LookupAttribute(oWindow, "268", Top3, HingingType & "-" & oRightSideLite.SubUnitName, "Left Stile")
                    End If

                    If rightProfOnLeftSide = "Lock Stile" And leftProfOnRightSide <> "Lock Stile" Then
                        CurrentMember = "Left"
                    ElseIf leftProfOnRightSide = "Lock Stile" And rightProfOnLeftSide <> "Lock Stile" Then
                        CurrentMember = "Right"
                    ElseIf leftProfOnRightSide = "Lock Stile" And rightProfOnLeftSide = "Lock Stile" Then
                        ' With lock stiles on both sides, position 1 picks the left member and any
                        ' other position picks the right.
                        If iAstragalPosition = 1 Then
                            CurrentMember = "Left"
                        Else
                            CurrentMember = "Right"
                        End If
                    Else
                        ' With no lock stile on either side, the left member is the default.
                        CurrentMember = "Left"
                    End If
                End If

        End Select
        Return CurrentMember
    End Function

#End Region


End Class
