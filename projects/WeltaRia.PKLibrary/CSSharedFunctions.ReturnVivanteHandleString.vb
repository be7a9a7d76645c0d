' Builds hardware order strings and installation clip counts for Vivante-series windows and doors.
' ReturnVivanteHandleString reads the unit's hardware answers once and then runs up to four
' independent blocks: primary casement handle, second French casement handle, active door handle,
' inactive door handle. Each block that applies turns finish, escutcheon plate and handle type
' into a part number and cost, and appends "part:cost:1" to one colon-joined result.
' ReturnVivanteInstallationClipQty climbs to the top-level window, takes its sub-mull group, and
' sums clips along every frame edge that has no mull.
Imports System.Math
Imports WeltaRia.VSAPKLibrary
Imports WeltaRia.AFSLibrary
Imports ZALDETIA.User
Imports ZALDETIA.ProjectLibrary
Imports TormeVex
Imports MissionLibrary = ZALDETIA.Interface.RibbonMissions.MissionLibrary
Imports MissionInfo = ZALDETIA.Interface.RibbonMissions.MissionInfo


Partial Public Class CSSharedFunctions
    Inherits VSAPKLibrary


    ''' <summary>
    ''' Returns an empty string when the unit type does not qualify or when no block produces a
    ''' complete part number. Otherwise it returns triples joined by colons. Example: a French
    ''' casement with strWhichAssembly "All", Dark Brown Silicon Bronze, Arch and Little Beaver Tail
    ''' gives "MPW-A100-L-95-S3:136.43:1:MPW-A100-L-95-S3:136.43:1", one triple per sash. The cost
    ''' text comes from implicit Single-to-String conversion.
    ''' </summary>
    Public Shared Function ReturnVivanteHandleString(ByVal oCommon As AVSACommon, ByVal SourceWindow As Window, ByVal strWhichAssembly As String) As String
        Dim strHandleCode As String = ""

        ' The "Hardware Color" answer decides the finish code for both window and door handles;
        ' the door blocks read this same variable.
        Dim strWindowPlateFinish As String = GetQuestionCurrentBackEndValue(SourceWindow, "Hardware-Accessories", "Hardware Color", True, "")
        Dim strWindowEscutcheonPlate As String = GetQuestionCurrentBackEndValue(SourceWindow, "Hardware-Accessories", "Window Escutcheon Plate", True, "")
        Dim strWindowHandleType As String = GetQuestionCurrentBackEndValue(SourceWindow, "Hardware-Accessories", "Window Handle Type", True, "")
        Dim strDoorHandleType As String = GetQuestionCurrentBackEndValue(SourceWindow, "Hardware-Accessories", "Door Handle Type", True, "")
        Dim strDoorEscutcheonPlate As String = GetQuestionCurrentBackEndValue(SourceWindow, "Hardware-Accessories", "Door Escutcheon Plate", True, "")
        Dim strKeyedCylinder As String = GetQuestionCurrentBackEndValue(SourceWindow, "Hardware-Accessories", "Keyed Cylinder", True, "")
        ' Hinging picks which sash or panel carries the handle. The code compares LR-L/LR-R for
        ' French casements and AL/AR for two-panel doors.
        Dim strHinging As String = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Hinging", True, "")

        Dim strUnitType As String = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Unit Type", True, "")

        ' These three flags, together with strWhichAssembly, choose which of the four blocks below
        ' run. More than one block can run in the same call.
        Dim blnIsCasement As Boolean = CC_IsCasement(SourceWindow)
        Dim blnIsFrenchCasement As Boolean = CC_IsFrenchCasement(SourceWindow)
        Dim blnIsExteriorDoor As Boolean = CC_IsExteriorDoor(SourceWindow)

        ' Stays 0 when there is no parent windowset or the layout question lookup yields Nothing.
        ' With 0, neither door block can match, because both require 1 or 2 panels.
        Dim intNumPanelsWide As Integer = 0
        If Not SourceWindow.ParentWindowset Is Nothing Then
            If Not SourceWindow.ParentWindowset.LayoutQuestions("Number of Panels Wide") Is Nothing Then
                ' CInt rounds the float answer to the nearest integer, so only values that round
                ' to 1 or 2 enable the door blocks.
                intNumPanelsWide = CInt(SourceWindow.ParentWindowset.LayoutQuestions("Number of Panels Wide").CurrentFloatValue)
            End If
        End If

        ' Handles are priced only for complete units, and for sash-only orders only when the unit
        ' is an exterior door. Every other unit type returns "".
        If (strUnitType = "Complete Unit" Or (strUnitType = "Sash Only" And blnIsExteriorDoor)) Then
            ' VB gives And higher precedence than Or. The test is therefore (casement And any sash
            ' or All) Or (French casement And the sash on the hinging side or All). Both And and
            ' Or here evaluate every operand, which is harmless since they only compare strings.
            If blnIsCasement And (strWhichAssembly.Contains("Sash") Or strWhichAssembly = "All") Or blnIsFrenchCasement And ((strWhichAssembly = "Sash - Left" And strHinging = "LR-L") Or (strWhichAssembly = "Sash - Right" And strHinging = "LR-R") Or strWhichAssembly = "All") Then
                Dim strWindowHandleFullPartNumber As String = ""
                Dim sngWindowHandleCost As Single = CSng(0)

                Dim strWindowHandlePlateFinishCode As String = ""
                ' Finish sets both the two-letter suffix and the base cost: 136.43 for the dark
                ' patinas and 191 for the polished bronzes. A finish containing "Custom" gets "??"
                ' and keeps cost 0. Any other finish leaves the suffix empty, and the check below
                ' then drops the part entirely.
                If strWindowPlateFinish = "Dark Brown Silicon Bronze" Then
                    strWindowHandlePlateFinishCode = "S3"
                    sngWindowHandleCost = CSng(136.43)
                ElseIf strWindowPlateFinish = "Dark Grey - Black Patina" Then
                    strWindowHandlePlateFinishCode = "W3"
                    sngWindowHandleCost = CSng(136.43)
                ElseIf strWindowPlateFinish = "Polished Silicon Bronze" Then
                    strWindowHandlePlateFinishCode = "SP"
                    sngWindowHandleCost = CSng(191)
                ElseIf strWindowPlateFinish = "Polished White Bronze" Then
                    strWindowHandlePlateFinishCode = "WP"
                    sngWindowHandleCost = CSng(191)
                ElseIf strWindowPlateFinish.Contains("Custom") Then
                    strWindowHandlePlateFinishCode = "??"
                End If

                ' The escutcheon code is the part-number prefix. A custom plate resets the cost to
                ' 0 even after the finish step has priced it. So Dark Brown with a Custom plate
                ' yields "???-???-…-S3" at cost 0.
                Dim strWindowEscutcheneonPlateCode As String = ""
                If strWindowEscutcheonPlate = "Arch" Then
                    strWindowEscutcheneonPlateCode = "MPW-A100-"
                ElseIf strWindowEscutcheonPlate = "Bevel Edge" Then
                    strWindowEscutcheneonPlateCode = "MPW-100-"
                ElseIf strWindowEscutcheonPlate.Contains("Custom") Then
                    strWindowEscutcheneonPlateCode = "???-???-"
                    sngWindowHandleCost = CSng(0)
                End If

                Dim strWindowHandleCode As String = ""
                ' The handle code is the middle segment. As with the plate, a custom handle zeroes
                ' whatever cost the finish assigned.
                If strWindowHandleType = "Little Beaver Tail" Then
                    strWindowHandleCode = "L-95-"
                ElseIf strWindowHandleType = "Mini Quigley" Then
                    strWindowHandleCode = "L-16-"
                ElseIf strWindowHandleType = "Mini Flat" Then
                    strWindowHandleCode = "L-11-"
                ElseIf strWindowHandleType.Contains("Custom") Then
                    strWindowHandleCode = "?-??-"
                    sngWindowHandleCost = CSng(0)
                End If

                ' All three segments must be non-empty, so an unrecognised answer for any one
                ' question silently omits this handle instead of emitting a partial part number.
                If strWindowEscutcheneonPlateCode <> "" And strWindowHandleCode <> "" And strWindowHandlePlateFinishCode <> "" Then
                    strWindowHandleFullPartNumber = strWindowEscutcheneonPlateCode & strWindowHandleCode & strWindowHandlePlateFinishCode

                    If strHandleCode <> "" Then strHandleCode = strHandleCode & ":"
                    strHandleCode = strWindowHandleFullPartNumber & ":" & sngWindowHandleCost & ":1"
                End If
            End If

            ' Covers the second leaf of a French casement: the sash opposite the hinging value
            ' (Left with LR-R, Right with LR-L). With "All", both this block and the first one
            ' run, so two window handle triples are appended.
            If blnIsFrenchCasement And ((strWhichAssembly = "Sash - Left" And strHinging = "LR-R") Or (strWhichAssembly = "Sash - Right" And strHinging = "LR-L") Or strWhichAssembly = "All") Then
                Dim strWindowHandleFullPartNumber As String = ""
                Dim sngWindowHandleCost As Single = CSng(0)

                ' The codes and costs here repeat the first block exactly. A change to a window
                ' part number or price must be made in both places to keep the two sashes
                ' consistent.
                Dim strWindowHandlePlateFinishCode As String = ""
                If strWindowPlateFinish = "Dark Brown Silicon Bronze" Then
                    strWindowHandlePlateFinishCode = "S3"
                    sngWindowHandleCost = CSng(136.43)
                ElseIf strWindowPlateFinish = "Dark Grey - Black Patina" Then
                    strWindowHandlePlateFinishCode = "W3"
                    sngWindowHandleCost = CSng(136.43)
                ElseIf strWindowPlateFinish = "Polished Silicon Bronze" Then
                    strWindowHandlePlateFinishCode = "SP"
                    sngWindowHandleCost = CSng(191)
                ElseIf strWindowPlateFinish = "Polished White Bronze" Then
                    strWindowHandlePlateFinishCode = "WP"
                    sngWindowHandleCost = CSng(191)
                ElseIf strWindowPlateFinish.Contains("Custom") Then
                    strWindowHandlePlateFinishCode = "??"
                End If

                Dim strWindowEscutcheneonPlateCode As String = ""
                If strWindowEscutcheonPlate = "Arch" Then
                    strWindowEscutcheneonPlateCode = "MPW-A100-"
                ElseIf strWindowEscutcheonPlate = "Bevel Edge" Then
                    strWindowEscutcheneonPlateCode = "MPW-100-"
                ElseIf strWindowEscutcheonPlate.Contains("Custom") Then
                    strWindowEscutcheneonPlateCode = "???-???-"
                    sngWindowHandleCost = CSng(0)
                End If

                Dim strWindowHandleCode As String = ""
                If strWindowHandleType = "Little Beaver Tail" Then
                    strWindowHandleCode = "L-95-"
                ElseIf strWindowHandleType = "Mini Quigley" Then
                    strWindowHandleCode = "L-16-"
                ElseIf strWindowHandleType = "Mini Flat" Then
                    strWindowHandleCode = "L-11-"
                ElseIf strWindowHandleType.Contains("Custom") Then
                    strWindowHandleCode = "?-??-"
                    sngWindowHandleCost = CSng(0)
                End If

                If strWindowEscutcheneonPlateCode <> "" And strWindowHandleCode <> "" And strWindowHandlePlateFinishCode <> "" Then
                    strWindowHandleFullPartNumber = strWindowEscutcheneonPlateCode & strWindowHandleCode & strWindowHandlePlateFinishCode

                    If strHandleCode <> "" Then strHandleCode = strHandleCode & ":"
                    ' Unlike the first block, this appends to any existing text, after adding the
                    ' colon separator when the string is not empty.
                    strHandleCode = strHandleCode & strWindowHandleFullPartNumber & ":" & sngWindowHandleCost & ":1"
                End If
            End If

            ' Active door handle. On a one-panel door it applies to any assembly whose name
            ' contains "Panel", or to "All". On a two-panel door it applies to Panel 1 with AL
            ' hinging, Panel 2 with AR hinging, or "All". Any other panel count skips it.
            If blnIsExteriorDoor And intNumPanelsWide = 1 And (strWhichAssembly.Contains("Panel") Or strWhichAssembly = "All") Or blnIsExteriorDoor And intNumPanelsWide = 2 And ((strWhichAssembly = "Panel 1" And strHinging = "AL") Or (strWhichAssembly = "Panel 2" And strHinging = "AR") Or strWhichAssembly = "All") Then
                Dim strDoorHandleFullPartNumber As String = ""
                Dim sngDoorHandleCost As Single = CSng(0)

                Dim strDoorHandlePlateFinishCode As String = ""
                ' Door handles share the window finish answer but are priced higher: 725 for dark
                ' patinas and 1015 for polished bronzes.
                If strWindowPlateFinish = "Dark Brown Silicon Bronze" Then
                    strDoorHandlePlateFinishCode = "S3"
                    sngDoorHandleCost = CSng(725)
                ElseIf strWindowPlateFinish = "Dark Grey - Black Patina" Then
                    strDoorHandlePlateFinishCode = "W3"
                    sngDoorHandleCost = CSng(725)
                ElseIf strWindowPlateFinish = "Polished Silicon Bronze" Then
                    strDoorHandlePlateFinishCode = "SP"
                    sngDoorHandleCost = CSng(1015)
                ElseIf strWindowPlateFinish = "Polished White Bronze" Then
                    strDoorHandlePlateFinishCode = "WP"
                    sngDoorHandleCost = CSng(1015)
                ElseIf strWindowPlateFinish.Contains("Custom") Then
                    strDoorHandlePlateFinishCode = "??"
                End If

                Dim strDoorEscutcheneonPlateCode As String = ""
                ' Keyed cylinder "Yes" selects the plain 811 plate code, and "No" selects the PF
                ' variant. Any other answer, including an empty one, leaves the plate code empty,
                ' and the completeness check then drops the door handle.
                If strKeyedCylinder = "Yes" Then
                    If strDoorEscutcheonPlate = "Arch Top" Then
                        strDoorEscutcheneonPlateCode = "CMP-US-A811-"
                    ElseIf strDoorEscutcheonPlate = "Bevel Edge" Then
                        strDoorEscutcheneonPlateCode = "CMP-US-811-"
                    ElseIf strDoorEscutcheonPlate.Contains("Custom") Then
                        ' Custom plates use a placeholder of matching shape and reset the door
                        ' cost to 0.
                        strDoorEscutcheneonPlateCode = "???-??-???-"
                        sngDoorHandleCost = CSng(0)
                    End If
                ElseIf strKeyedCylinder = "No" Then
                    If strDoorEscutcheonPlate = "Arch Top" Then
                        strDoorEscutcheneonPlateCode = "CMP-US-A811PF-"
                    ElseIf strDoorEscutcheonPlate = "Bevel Edge" Then
                        strDoorEscutcheneonPlateCode = "CMP-US-811PF-"
                    ElseIf strDoorEscutcheonPlate.Contains("Custom") Then
                        strDoorEscutcheneonPlateCode = "???-??-?????-"
                        sngDoorHandleCost = CSng(0)
                    End If
                End If

                Dim strDoorHandleCode As String = ""
                ' Door handle codes follow the same pattern as the window ones but use the
                ' full-size names and 1xx numbers.
                If strDoorHandleType = "Beaver Tail" Then
                    strDoorHandleCode = "L-105-"
                ElseIf strDoorHandleType = "Quigley" Then
                    strDoorHandleCode = "L-116-"
                ElseIf strDoorHandleType = "Flat" Then
                    strDoorHandleCode = "L-111-"
                ElseIf strDoorHandleType.Contains("Custom") Then
                    strDoorHandleCode = "?-???-"
                    sngDoorHandleCost = CSng(0)
                End If

                ' With "All" on a two-panel door, the triple from this block lands before the one
                ' from the block below.
                If strDoorEscutcheneonPlateCode <> "" And strDoorHandleCode <> "" And strDoorHandlePlateFinishCode <> "" Then
                    strDoorHandleFullPartNumber = strDoorEscutcheneonPlateCode & strDoorHandleCode & strDoorHandlePlateFinishCode

                    If strHandleCode <> "" Then strHandleCode = strHandleCode & ":"
                    strHandleCode = strHandleCode & strDoorHandleFullPartNumber & ":" & sngDoorHandleCost & ":1"
                End If
            End If

            ' Inactive leaf of a two-panel door: the panel opposite the active one (Panel 1 with
            ' AR, Panel 2 with AL), or "All". It is priced from the same finish table as the
            ' active handle.
            If blnIsExteriorDoor And intNumPanelsWide = 2 And ((strWhichAssembly = "Panel 1" And strHinging = "AR") Or (strWhichAssembly = "Panel 2" And strHinging = "AL") Or strWhichAssembly = "All") Then
                Dim strDoorHandleFullPartNumber As String = ""
                Dim sngDoorHandleCost As Single = CSng(0)

                Dim strDoorHandlePlateFinishCode As String = ""
                If strWindowPlateFinish = "Dark Brown Silicon Bronze" Then
                    strDoorHandlePlateFinishCode = "S3"
                    sngDoorHandleCost = CSng(725)
                ElseIf strWindowPlateFinish = "Dark Grey - Black Patina" Then
                    strDoorHandlePlateFinishCode = "W3"
                    sngDoorHandleCost = CSng(725)
                ElseIf strWindowPlateFinish = "Polished Silicon Bronze" Then
                    strDoorHandlePlateFinishCode = "SP"
                    sngDoorHandleCost = CSng(1015)
                ElseIf strWindowPlateFinish = "Polished White Bronze" Then
                    strDoorHandlePlateFinishCode = "WP"
                    sngDoorHandleCost = CSng(1015)
                ElseIf strWindowPlateFinish.Contains("Custom") Then
                    strDoorHandlePlateFinishCode = "??"
                End If

                Dim strDoorEscutcheneonPlateCode As String = ""
                ' Here the plate code ignores the keyed cylinder answer and always takes the PF
                ' variant, so this handle is emitted even when Keyed Cylinder is blank.
                If strDoorEscutcheonPlate = "Arch Top" Then
                    strDoorEscutcheneonPlateCode = "CMP-US-A811PF-"
                ElseIf strDoorEscutcheonPlate = "Bevel Edge" Then
                    strDoorEscutcheneonPlateCode = "CMP-US-811PF-"
                ElseIf strDoorEscutcheonPlate.Contains("Custom") Then
                    strDoorEscutcheneonPlateCode = "???-??-?????-"
                    sngDoorHandleCost = CSng(0)
                End If

                Dim strDoorHandleCode As String = ""
                If strDoorHandleType = "Beaver Tail" Then
                    strDoorHandleCode = "L-105-"
                ElseIf strDoorHandleType = "Quigley" Then
                    strDoorHandleCode = "L-116-"
                ElseIf strDoorHandleType = "Flat" Then
                    strDoorHandleCode = "L-111-"
                ElseIf strDoorHandleType.Contains("Custom") Then
                    strDoorHandleCode = "?-???-"
                    sngDoorHandleCost = CSng(0)
                End If

                ' Same completeness rule as the other blocks: a missing finish, plate or handle
                ' code omits this triple.
                If strDoorEscutcheneonPlateCode <> "" And strDoorHandleCode <> "" And strDoorHandlePlateFinishCode <> "" Then
                    strDoorHandleFullPartNumber = strDoorEscutcheneonPlateCode & strDoorHandleCode & strDoorHandlePlateFinishCode

                    If strHandleCode <> "" Then strHandleCode = strHandleCode & ":"
                    strHandleCode = strHandleCode & strDoorHandleFullPartNumber & ":" & sngDoorHandleCost & ":1"
                End If
            End If
        End If

        ' Callers receive "" when nothing applied. Otherwise they receive the colon-joined triples
        ' in block order: sash, second sash, active door, inactive door.
        Return strHandleCode
    End Function

    ''' <summary>
    ''' Only returns a non-zero count for windows whose own SeriesName contains "Vivante". The count
    ''' itself is computed over the whole sub-mull group of the top-level window, not just oWindow.
    ''' </summary>
    Private Shared Function ReturnVivanteInstallationClipQty(ByVal oWindow As Window) As Single
        ' Walks ParentWindow links until the root, so that the group lookup below starts from the
        ' primary window of the assembly.
        Dim oPrimaryWindow As Window = oWindow
        Do Until oPrimaryWindow.ParentWindow Is Nothing
            oPrimaryWindow = CType(oPrimaryWindow.ParentWindow, Window)
        Loop

        ' Accumulates across all WIDs and all four edges. Each call starts from zero, so counts
        ' never carry over between calls.
        Dim sngClipTotal As Single = 0
        If oWindow.SeriesName.Contains("Vivante") Then
            Dim oSMG As MullHelpers.SubMullGroup = MullHelpers.GetSMGFromWindow(oPrimaryWindow)
            Dim sngTopHeight As Single = 0
            Dim sngBottomHeight As Single = 0
            Dim sngLeftWidth As Single = 0
            Dim sngRightWidth As Single = 0
            Dim sngAvailableWidth As Single = 0
            Dim sngAvailableHeight As Single = 0
            Dim intSashesWide As Integer = 0
            Dim intSashesHigh As Integer = 0
            ' Every edge with no mull is treated as a perimeter edge. It gets 2 corner clips, plus
            ' 1 for each adjoining side that does have a mull, plus intermediate clips spread
            ' along its length.
            For Each oWID As Window In oSMG.WIDs
                ' Left edge of this WID. The top and bottom end allowances are 8 where a mull
                ' meets that end and 6 otherwise; each mulled end also adds one clip.
                If oWID.LeftMulls.Count = 0 Then
                    sngClipTotal = sngClipTotal + 2
                    If oWID.TopMulls.Count > 0 Then
                        sngTopHeight = 8
                        sngClipTotal = sngClipTotal + 1
                    Else
                        sngTopHeight = 6
                    End If
                    If oWID.BottomMulls.Count > 0 Then
                        sngBottomHeight = 8
                        sngClipTotal = sngClipTotal + 1
                    Else
                        sngBottomHeight = 6
                    End If
                    ' Example: height 48 with no top or bottom mulls gives 48-6-6 = 36, and 36/16
                    ' - 1 = 1.25. That value is passed to GeneralMath.Round with
                    ' RoundDirection.Up, and the result is converted by CInt.
                    sngAvailableHeight = oWID.Height - sngTopHeight - sngBottomHeight
                    intSashesHigh = CInt(GeneralMath.Round(sngAvailableHeight / CSng(16) - 1, 1, GeneralMath.RoundDirection.Up))
                    sngClipTotal = sngClipTotal + intSashesHigh
                End If
                ' Right edge: identical rules to the left edge. The end heights are recomputed
                ' here because the shared variables still hold the left edge's values.
                If oWID.RightMulls.Count = 0 Then
                    sngClipTotal = sngClipTotal + 2
                    If oWID.TopMulls.Count > 0 Then
                        sngTopHeight = 8
                        sngClipTotal = sngClipTotal + 1
                    Else
                        sngTopHeight = 6
                    End If
                    If oWID.BottomMulls.Count > 0 Then
                        sngBottomHeight = 8
                        sngClipTotal = sngClipTotal + 1
                    Else
                        sngBottomHeight = 6
                    End If
                    sngAvailableHeight = oWID.Height - sngTopHeight - sngBottomHeight
                    intSashesHigh = CInt(GeneralMath.Round(sngAvailableHeight / CSng(16) - 1, 1, GeneralMath.RoundDirection.Up))
                    sngClipTotal = sngClipTotal + intSashesHigh
                End If
                ' Top edge. The allowances now come from the left and right mulls, and the span is
                ' measured against the WID width instead of its height.
                If oWID.TopMulls.Count = 0 Then
                    sngClipTotal = sngClipTotal + 2
                    If oWID.LeftMulls.Count > 0 Then
                        sngLeftWidth = 8
                        sngClipTotal = sngClipTotal + 1
                    Else
                        sngLeftWidth = 6
                    End If
                    If oWID.RightMulls.Count > 0 Then
                        sngRightWidth = 8
                        sngClipTotal = sngClipTotal + 1
                    Else
                        sngRightWidth = 6
                    End If
                    ' Example: width 40 with a mull on the right only gives 40-6-8 = 26, and 26/16
                    ' - 1 = 0.625 before rounding up. The right mull has already added 1 clip
                    ' above.
                    sngAvailableWidth = oWID.Width - sngLeftWidth - sngRightWidth
                    intSashesWide = CInt(GeneralMath.Round(sngAvailableWidth / CSng(16) - 1, 1, GeneralMath.RoundDirection.Up))
                    sngClipTotal = sngClipTotal + intSashesWide
                End If
                ' Bottom edge: mirrors the top edge, using the same width allowances and the same
                ' 16-unit spacing.
                If oWID.BottomMulls.Count = 0 Then
                    sngClipTotal = sngClipTotal + 2
                    If oWID.LeftMulls.Count > 0 Then
                        sngLeftWidth = 8
                        sngClipTotal = sngClipTotal + 1
                    Else
                        sngLeftWidth = 6
                    End If
                    If oWID.RightMulls.Count > 0 Then
                        sngRightWidth = 8
                        sngClipTotal = sngClipTotal + 1
                    Else
                        sngRightWidth = 6
                    End If
                    sngAvailableWidth = oWID.Width - sngLeftWidth - sngRightWidth
                    intSashesWide = CInt(GeneralMath.Round(sngAvailableWidth / CSng(16) - 1, 1, GeneralMath.RoundDirection.Up))
                    sngClipTotal = sngClipTotal + intSashesWide
                End If
            Next
        End If

        ' Returned as a Single even though only whole numbers are ever added. A non-Vivante window
        ' returns 0 without looking at the group.
        Return sngClipTotal
    End Function
End Class
