' Adds tenoning instructions to wood parts of a timber sliding door panel by matching rows from a
' tenoning lookup table against the part's style and the panel's hinging, bracketing and
' automation answers. Part and assembly instructions and window question answers are read first,
' and then the table rows for the part's profile and width are walked in table order. Each
' qualifying row is either appended to comma-separated station, head and colour lists tagged with
' its tenon orientation, or taken alone, which ends the scan. Only when a station value was
' gathered are the results written back onto the part as new instructions. Row order in the table
' therefore decides both the order of list entries and which single row wins.
Imports System.Data.OleDb
Imports ZALDETIA.DataLayer
Imports WeltaRia
Imports WeltaRia.DataLayer
Imports ZALDETIA.Services
Imports WeltaRia.WindowClassLibrary
Imports TormeVex
Imports ZALDETIA.ResponseForm.ResponseFormClassLibrary
Imports ZALDETIA.DataLayer.Data
Imports ZALDETIA.DrawingObjects
Imports System.Runtime.InteropServices
Imports EDI.Constants

Partial Public Class BillOfMaterials_Routings_AssemblyInstructions
    Inherits VSAPKLibrary

#Region " 1310-W_Timber_Sliding_Door_Panel "

    ''' <summary>
    ''' Works only through instructions on the part and assembly and answers on the window. The part
    ''' is changed only by the AddNewPartInstruction calls at the end. Ineligible parts, empty
    ''' tables and tables with no matching rows leave the part as it was.
    ''' </summary>
    Private Sub Add_1310W_SlidingDoorPanelTenoningPartsList(ByVal oWindow As WeltaRia.AWindow, ByVal oAssembly As MultilevelBom, ByVal oPart As MultilevelBomPart)

        ' Part Type decides which table rows can apply to this part. Profile, together with Part
        ' Width, selects the table.
        Dim sPartStyle As String = GetInstructionValues(oPart.Instructions("Part Type"))
        Dim sPartMaterialClass As String = GetInstructionValues(oPart.Instructions("Part Class"))
        Dim sProfileName As String = GetInstructionValues(oPart.Instructions("Profile"))

        Dim sLockType As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Hinging", True, "")
        ' Hinging comes from the assembly's Panel Hinging instruction rather than from the window
        ' answers. It feeds both the bracketing flag and the Stile - Stat case.
        Dim sHinging As String = GetInstructionValues(oAssembly.Instructions("Panel Hinging"))
        Dim sPanelThickness As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Panel Thickness", True, "")
        ' Panel Automation separates astragal and lock stile rows. An empty answer or "No" counts
        ' as no automation in the astragal, primary lock stile and automation-only cases.
        Dim sPanelAutomation As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Hardware-Accessories", "Panel Automation", True, "")

        ' Bracketing is on only when the Meeting Stile Brackets question has a non-empty answer
        ' and the panel hinging text contains "Active" as a case-sensitive substring. It chooses
        ' between the With Brackets and No Brackets row types.
        Dim bBracketing As Boolean = False

        Dim sExtrusionBracketing As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Hardware-Accessories", "Meeting Stile Brackets", True, "")
        If sExtrusionBracketing <> "" Then
            If sHinging.Contains("Active") = True Then bBracketing = True
        End If

        ' Only wood stiles, rails, astragals, filler covers and meeting stile fillers are
        ' processed, and every other part returns with nothing added. Meeting stile fillers are
        ' matched by substring, so any style containing that text qualifies.
        If sPartMaterialClass = "Wood Part" And (sPartStyle = "Stile" Or sPartStyle = "Rail" Or sPartStyle = "Astragal" Or sPartStyle = "Filler Cover" Or sPartStyle.Contains("Meeting Stile Filler") = True) Then

            ' These hold the result across all rows. Appending cases add "value orientation"
            ' entries joined by ", ". Replacing cases overwrite the entries with one row's values,
            ' without the orientation, and end the row loop.
            Dim sIncludedPartType As String = ""
            Dim sIncludedStation As String = ""
            Dim sIncludedHead As String = ""
            ' Tenon Orientation lives outside the row loop and is assigned only when a row's cell
            ' is non-empty. A row with an empty orientation cell therefore keeps the previous
            ' row's orientation.
            Dim sTenonOrientation As String = ""
            Dim sIncludedStationColor As String = ""

            ' The numeric width is passed with the profile to choose which tenoning rows come
            ' back.
            Dim dPartWidth As Single = GetInstructionValues_Numeric(oPart.Instructions("Part Width"))

            Dim oPartsDataTable As System.Data.DataTable = CSSharedFunctions.BOM_GetWoodPartsSlidingDoorTenoning(LibraryObject, sProfileName, dPartWidth)
            ' A table of Nothing skips the loop and leaves the result empty, so nothing is added.
            If oPartsDataTable Is Nothing = False Then
                ' An empty table returns at once, with the same outcome as finding no matching
                ' row.
                If oPartsDataTable.Rows.Count = 0 Then Return

                Dim oDataRow As DataRow
                For Each oDataRow In oPartsDataTable.Rows
                    If oDataRow Is Nothing = False Then
                        ' These are reset for every row. A blank cell therefore reads as empty
                        ' here, unlike the orientation.
                        Dim sStation As String = ""
                        Dim sHead As String = ""
                        Dim sPartType As String = ""
                        Dim sMaxPartWidth As String = ""
                        Dim sStationColor As String = ""

                        Dim oDataColumn As DataColumn
                        ' Columns are matched by name. Extra columns are ignored, and a missing
                        ' column leaves its value empty.
                        For Each oDataColumn In oPartsDataTable.Columns

                            Dim sColumnName As String = oDataColumn.ColumnName
                            Dim sColumnValue As String = oDataRow(sColumnName).ToString

                            ' A DBNull cell converts to an empty string, so null and blank cells
                            ' are both skipped.
                            If sColumnValue <> "" Then

                                Select Case sColumnName
                                    Case "Part Type"
                                        sPartType = sColumnValue
                                    Case "Station"
                                        sStation = sColumnValue
                                    Case "Head"
                                        sHead = sColumnValue
                                    Case "Tenon Orientation"
                                        sTenonOrientation = sColumnValue
                                    Case "Station Color"
                                        sStationColor = sColumnValue
                                    Case "Max Part Width"
                                        sMaxPartWidth = sColumnValue
                                End Select

                            End If
                        Next

                        ' The row's part type picks a case, and part types not listed are skipped.
                        ' Each case also tests the part style, hinging, bracketing or automation,
                        ' so a row can be ignored even when its type matches. Exit For inside a
                        ' case leaves the row loop; the column loop has already finished.
                        Select Case sPartType
                            ' For a Rail part, the first row in table order that is a Rail or one
                            ' of the bottom-rail types is taken as it stands, and scanning stops.
                            ' No orientation is added.
                            Case "Rail"
                                If sPartStyle = "Rail" Then
                                    sIncludedStation = sStation
                                    sIncludedHead = sHead
                                    sIncludedPartType = sPartType
                                    sIncludedStationColor = sStationColor
                                    Exit For
                                End If
                            ' Bottom rail variants are treated exactly like a plain Rail row, so
                            ' whichever of these rows comes first wins.
                            Case "Active Bottom Rail w/Brackets", "Bottom Rail", "Active Bottom Rail", "Stat Bottom Rail"
                                If sPartStyle = "Rail" Then
                                    sIncludedStation = sStation
                                    sIncludedHead = sHead
                                    sIncludedPartType = sPartType
                                    sIncludedStationColor = sStationColor
                                    Exit For
                                End If
                            ' Astragal parts append Bottom rows, and Top rows when automation is
                            ' absent.
                            Case "Astragal", "Heritage Astragal New 2 pc", "Heritage Astragal New 2pc", "Heritage Astragal new 2 pc", "Ultra Astragal New 2 pc", "Ultra Astragal New 2pc", "VLC Astragal New 2 pc"
                                If sPartStyle = "Astragal" Then
                                    If (sTenonOrientation = "Top" And (sPanelAutomation = "No" Or sPanelAutomation = "")) Or sTenonOrientation = "Bottom" Then
                                        ' An empty station list marks the first entry, and head
                                        ' and colour follow the same test. For example, rows S1/H1
                                        ' Bottom then S2/H2 Top give Station "S1 Bottom, S2 Top"
                                        ' and Head "H1 Bottom, H2 Top".
                                        If sIncludedStation.Length = 0 Then
                                            sIncludedStation = sStation & " " & sTenonOrientation
                                            sIncludedHead = sHead & " " & sTenonOrientation
                                            ' The first colour entry ends with ", " and the second
                                            ' entry is appended directly after it, with later
                                            ' entries separated by ", ". For example,
                                            ' "Red" Top then "Blue" Bottom gives "Red Top, Blue
                                            ' Bottom".
                                            sIncludedStationColor = sStationColor & " " & sTenonOrientation & ", "
                                        Else
                                            sIncludedStation &= ", " & sStation & " " & sTenonOrientation
                                            sIncludedHead &= ", " & sHead & " " & sTenonOrientation
                                            sIncludedStationColor &= If(sIncludedStationColor.EndsWith(", "), "", ", ") & sStationColor & " " & sTenonOrientation
                                        End If
                                        ' Part type is overwritten rather than joined, so the type
                                        ' of the last appended row is kept.
                                        sIncludedPartType = sPartType
                                    Else
                                        ' Any other orientation, including a Top row when
                                        ' automation is chosen, discards earlier entries and takes
                                        ' this row's values without an orientation before
                                        ' stopping.
                                        sIncludedStation = sStation
                                        sIncludedHead = sHead
                                        sIncludedPartType = sPartType
                                        sIncludedStationColor = sStationColor
                                        Exit For
                                    End If
                                End If
                            ' On an Astragal part, a Top row of this type is appended to the
                            ' lists. Any other orientation takes the row alone and stops the scan.
                            Case "All With Automated Option 2pc", "All With Automated Option 2 pc"
                                If sPartStyle = "Astragal" Then
                                    If sTenonOrientation = "Top" And (sPanelAutomation <> "No" Or sPanelAutomation <> "") Then
                                        If sIncludedStation.Length = 0 Then
                                            sIncludedStation = sStation & " " & sTenonOrientation
                                            sIncludedHead = sHead & " " & sTenonOrientation
                                            sIncludedStationColor = sStationColor & " " & sTenonOrientation & ", "
                                        Else
                                            sIncludedStation &= ", " & sStation & " " & sTenonOrientation
                                            sIncludedHead &= ", " & sHead & " " & sTenonOrientation
                                            sIncludedStationColor &= If(sIncludedStationColor.EndsWith(", "), "", ", ") & sStationColor & " " & sTenonOrientation
                                        End If
                                        sIncludedPartType = sPartType
                                    Else
                                        sIncludedStation = sStation
                                        sIncludedHead = sHead
                                        sIncludedPartType = sPartType
                                        sIncludedStationColor = sStationColor
                                        Exit For
                                    End If
                                End If
                            ' Meeting Stile Cover rows apply to both filler covers and meeting
                            ' stile fillers. Top and Bottom rows append, and any other orientation
                            ' replaces the result and stops.
                            Case "Meeting Stile Cover"
                                If sPartStyle = "Filler Cover" Or sPartStyle.Contains("Meeting Stile Filler") = True Then
                                    If sTenonOrientation = "Top" Or sTenonOrientation = "Bottom" Then
                                        If sIncludedStation.Length = 0 Then
                                            sIncludedStation = sStation & " " & sTenonOrientation
                                            sIncludedHead = sHead & " " & sTenonOrientation
                                            sIncludedStationColor = sStationColor & " " & sTenonOrientation & ", "
                                        Else
                                            sIncludedStation &= ", " & sStation & " " & sTenonOrientation
                                            sIncludedHead &= ", " & sHead & " " & sTenonOrientation
                                            sIncludedStationColor &= If(sIncludedStationColor.EndsWith(", "), "", ", ") & sStationColor & " " & sTenonOrientation
                                        End If
                                        sIncludedPartType = sPartType
                                    Else
                                        sIncludedStation = sStation
                                        sIncludedHead = sHead
                                        sIncludedPartType = sPartType
                                        sIncludedStationColor = sStationColor
                                        Exit For
                                    End If
                                End If
                            ' A plain Stile row is used only when no other row in the table
                            ' carries tenon or dowel machining.
                            Case "Stile"
                                Dim bDrillingConflict As Boolean = False
                                ' The whole table is scanned again for every plain Stile row,
                                ' wherever that row sits. For example, a table holding "Stile" and
                                ' "Stile - Tenon" rows drops the Stile row and leaves the tenon
                                ' row to supply the values.
                                For Each oDataRowCheck As System.Data.DataRow In oPartsDataTable.Rows
                                    ' Reference comparison skips the row being examined, so a
                                    ' Stile row never conflicts with itself.
                                    If oDataRow Is oDataRowCheck = False Then
                                        ' The check reads the Part Type column directly by name,
                                        ' so the table must contain that column. Matching is a
                                        ' case-sensitive substring test on "Tenon" or "Dowel".
                                        If oDataRowCheck("Part Type").ToString.Contains("Tenon") = True Or oDataRowCheck("Part Type").ToString.Contains("Dowel") = True Then
                                            bDrillingConflict = True
                                        End If
                                    End If
                                Next
                                ' Once past the conflict check, Top and Bottom rows on a Stile
                                ' part append, and any other orientation replaces the result and
                                ' stops.
                                If bDrillingConflict = False Then
                                    If sPartStyle = "Stile" Then
                                        If sTenonOrientation = "Top" Or sTenonOrientation = "Bottom" Then
                                            If sIncludedStation.Length = 0 Then
                                                sIncludedStation = sStation & " " & sTenonOrientation
                                                sIncludedHead = sHead & " " & sTenonOrientation
                                                sIncludedStationColor = sStationColor & " " & sTenonOrientation & ", "
                                            Else
                                                sIncludedStation &= ", " & sStation & " " & sTenonOrientation
                                                sIncludedHead &= ", " & sHead & " " & sTenonOrientation
                                                sIncludedStationColor &= If(sIncludedStationColor.EndsWith(", "), "", ", ") & sStationColor & " " & sTenonOrientation
                                            End If
                                            sIncludedPartType = sPartType
                                        Else
                                            sIncludedStation = sStation
                                            sIncludedHead = sHead
                                            sIncludedPartType = sPartType
                                            sIncludedStationColor = sStationColor
                                            Exit For
                                        End If
                                    End If
                                End If
                            ' Dowel rows are kept only when the part's Stile Tenon Description
                            ' mentions boring at that same end. A row that does not match is
                            ' skipped without stopping the scan.
                            Case "Stile - Dowel"
                                If sPartStyle = "Stile" Then
                                    Dim sTenonDescription As String = GetInstructionValues(oPart.Instructions("Stile Tenon Description"))
                                    If (sTenonOrientation = "Top" And sTenonDescription.Contains("Top Bored for Dowels")) Or (sTenonOrientation = "Bottom" And sTenonDescription.Contains("Bottom Bored for Dowels")) Then
                                        If sIncludedStation.Length = 0 Then
                                            sIncludedStation = sStation & " " & sTenonOrientation
                                            sIncludedStationColor = sStationColor & " " & sTenonOrientation & ", "
                                            sIncludedHead = sHead & " " & sTenonOrientation
                                            ' Here the orientation is added to the part type too.
                                            ' Because it is overwritten each time, Top then Bottom
                                            ' both matching leave the part type as "Stile - Dowel
                                            ' Bottom".
                                            sIncludedPartType = sPartType & " " & sTenonOrientation
                                        Else
                                            sIncludedStation &= ", " & sStation & " " & sTenonOrientation
                                            sIncludedHead &= ", " & sHead & " " & sTenonOrientation
                                            sIncludedStationColor &= If(sIncludedStationColor.EndsWith(", "), "", ", ") & sStationColor & " " & sTenonOrientation
                                            sIncludedPartType = sPartType & " " & sTenonOrientation
                                        End If
                                    End If
                                End If
                            ' Tenon rows use the same per-end test against the description,
                            ' looking for routing text instead of boring text. Unlike the other
                            ' cases, neither of these two ever replaces the result or ends the
                            ' loop.
                            Case "Stile - Tenon"
                                If sPartStyle = "Stile" Then
                                    Dim sTenonDescription As String = GetInstructionValues(oPart.Instructions("Stile Tenon Description"))
                                    If (sTenonOrientation = "Top" And sTenonDescription.Contains("Top Route for Tenon")) Or (sTenonOrientation = "Bottom" And sTenonDescription.Contains("Bottom Route for Tenon")) Then
                                        If sIncludedStation.Length = 0 Then
                                            sIncludedStation = sStation & " " & sTenonOrientation
                                            sIncludedStationColor = sStationColor & " " & sTenonOrientation & ", "
                                            sIncludedHead = sHead & " " & sTenonOrientation
                                            sIncludedPartType = sPartType & " " & sTenonOrientation
                                        Else
                                            sIncludedStation &= ", " & sStation & " " & sTenonOrientation
                                            sIncludedHead &= ", " & sHead & " " & sTenonOrientation
                                            sIncludedStationColor &= If(sIncludedStationColor.EndsWith(", "), "", ", ") & sStationColor & " " & sTenonOrientation
                                            sIncludedPartType = sPartType & " " & sTenonOrientation
                                        End If
                                    End If
                                End If
                            ' Stationary rows depend on the assembly hinging being exactly Fixed
                            ' or Stationary, not on the part style. They can therefore apply to
                            ' any eligible part style.
                            Case "Stile - Stat"
                                If sHinging = "Fixed" Or sHinging = "Stationary" Then
                                    If sTenonOrientation = "Top" Or sTenonOrientation = "Bottom" Then
                                        If sIncludedStation.Length = 0 Then
                                            sIncludedStation = sStation & " " & sTenonOrientation
                                            sIncludedHead = sHead & " " & sTenonOrientation
                                            sIncludedStationColor = sStationColor & " " & sTenonOrientation & ", "
                                        Else
                                            sIncludedStation &= ", " & sStation & " " & sTenonOrientation
                                            sIncludedHead &= ", " & sHead & " " & sTenonOrientation
                                            sIncludedStationColor &= If(sIncludedStationColor.EndsWith(", "), "", ", ") & sStationColor & " " & sTenonOrientation
                                        End If
                                        sIncludedPartType = sPartType
                                    Else
                                        sIncludedStation = sStation
                                        sIncludedHead = sHead
                                        sIncludedPartType = sPartType
                                        sIncludedStationColor = sStationColor
                                        Exit For
                                    End If
                                End If
                            ' Automation-only rows have no part-style test. They append only for a
                            ' Top orientation when Panel Automation has an answer other than "No",
                            ' and are otherwise ignored without stopping.
                            Case "Meeting Stile Cover - Automation Only", "Ultra Narrow Active Stile - Automation Only", "VLC Norrow Active Stile - Automation Only", "VLC Narrow Active Stile - Automation Only", "Heritage Narrow - Wide Active Stile - Automation Only", "VLC Wide Active Stile - Automation Only", "VLC Narrow Stile Primary Active Lock Stile - Automation Only", "Heritage Wide Primary Active Lock Stile - Automation Only", "VLC Wide Primary Active Lock Stile - Automation Only"
                                If sTenonOrientation = "Top" And (sPanelAutomation <> "No" And sPanelAutomation <> "") Then
                                    If sIncludedStation.Length = 0 Then
                                        sIncludedStation = sStation & " " & sTenonOrientation
                                        sIncludedHead = sHead & " " & sTenonOrientation
                                        sIncludedStationColor = sStationColor & " " & sTenonOrientation & ", "
                                    Else
                                        sIncludedStation &= ", " & sStation & " " & sTenonOrientation
                                        sIncludedHead &= ", " & sHead & " " & sTenonOrientation
                                        sIncludedStationColor &= If(sIncludedStationColor.EndsWith(", "), "", ", ") & sStationColor & " " & sTenonOrientation
                                    End If
                                    sIncludedPartType = sPartType
                                End If
                            ' Primary lock stile rows complement the automation-only ones: their
                            ' Top rows apply only without automation, and their Bottom rows always
                            ' apply. For example, with an automation answer other than "No", a
                            ' Bottom primary row S1 followed by a Top automation-only row S2 gives
                            ' Station "S1 Bottom, S2 Top".
                            Case "VLC Narrow Stile Primary Active Lock Stile", "Heritage Wide Primary ACtive Lock Stile", "Ultra Narrow Primary Active Lock Stile", "Ultra Narrow Primary Lock Stile", "VLC Wide Primary Active Lock Stile", "Ultra Wide Primary Active Lock Stile", "Ultra Wide Stile Primary Active Lock Stile", "Heritage Narrow Stile Primary Active Lock Stile"
                                If (sTenonOrientation = "Top" And (sPanelAutomation = "No" Or sPanelAutomation = "")) Or sTenonOrientation = "Bottom" Then
                                    If sIncludedStation.Length = 0 Then
                                        sIncludedStation = sStation & " " & sTenonOrientation
                                        sIncludedHead = sHead & " " & sTenonOrientation
                                        sIncludedStationColor = sStationColor & " " & sTenonOrientation & ", "
                                    Else
                                        sIncludedStation &= ", " & sStation & " " & sTenonOrientation
                                        sIncludedHead &= ", " & sHead & " " & sTenonOrientation
                                        sIncludedStationColor &= If(sIncludedStationColor.EndsWith(", "), "", ", ") & sStationColor & " " & sTenonOrientation
                                    End If
                                    sIncludedPartType = sPartType
                                End If
                            ' Bracket-dependent cover rows apply only to Filler Cover parts, not
                            ' to meeting stile fillers, and only when the bracketing flag matches.
                            ' Only one of the No Brackets and With Brackets types can qualify for
                            ' a given panel.
                            Case "Meeting Stile Cover - No Brackets"
                                If bBracketing = False Then
                                    If sPartStyle = "Filler Cover" Then
                                        If sTenonOrientation = "Top" Or sTenonOrientation = "Bottom" Then
                                            If sIncludedStation.Length = 0 Then
                                                sIncludedStation = sStation & " " & sTenonOrientation
                                                sIncludedHead = sHead & " " & sTenonOrientation
                                                sIncludedStationColor = sStationColor & " " & sTenonOrientation & ", "
                                            Else
                                                sIncludedStation &= ", " & sStation & " " & sTenonOrientation
                                                sIncludedHead &= ", " & sHead & " " & sTenonOrientation
                                                sIncludedStationColor &= If(sIncludedStationColor.EndsWith(", "), "", ", ") & sStationColor & " " & sTenonOrientation
                                            End If
                                            sIncludedPartType = sPartType
                                        Else
                                            sIncludedStation = sStation
                                            sIncludedHead = sHead
                                            sIncludedPartType = sPartType
                                            sIncludedStationColor = sStationColor
                                            Exit For
                                        End If
                                    End If
                                End If
                            ' Mirrors the No Brackets cover case, but requires the bracketing flag
                            ' to be set.
                            Case "Meeting Stile Cover - With Brackets"
                                If bBracketing = True Then
                                    If sPartStyle = "Filler Cover" Then
                                        If sTenonOrientation = "Top" Or sTenonOrientation = "Bottom" Then
                                            If sIncludedStation.Length = 0 Then
                                                sIncludedStation = sStation & " " & sTenonOrientation
                                                sIncludedHead = sHead & " " & sTenonOrientation
                                                sIncludedStationColor = sStationColor & " " & sTenonOrientation & ", "
                                            Else
                                                sIncludedStation &= ", " & sStation & " " & sTenonOrientation
                                                sIncludedHead &= ", " & sHead & " " & sTenonOrientation
                                                sIncludedStationColor &= If(sIncludedStationColor.EndsWith(", "), "", ", ") & sStationColor & " " & sTenonOrientation
                                            End If
                                            sIncludedPartType = sPartType
                                        Else
                                            sIncludedStation = sStation
                                            sIncludedHead = sHead
                                            sIncludedPartType = sPartType
                                            sIncludedStationColor = sStationColor
                                            Exit For
                                        End If
                                    End If
                                End If
                            ' Active stile rows are split on the bracketing flag in the same way
                            ' as the cover rows. Here the part style must be Stile.
                            Case "Stile - No Brackets - Active"
                                If bBracketing = False Then
                                    If sPartStyle = "Stile" Then
                                        If sTenonOrientation = "Top" Or sTenonOrientation = "Bottom" Then
                                            If sIncludedStation.Length = 0 Then
                                                sIncludedStation = sStation & " " & sTenonOrientation
                                                sIncludedHead = sHead & " " & sTenonOrientation
                                                sIncludedStationColor = sStationColor & " " & sTenonOrientation & ", "
                                            Else
                                                sIncludedStation &= ", " & sStation & " " & sTenonOrientation
                                                sIncludedHead &= ", " & sHead & " " & sTenonOrientation
                                                sIncludedStationColor &= If(sIncludedStationColor.EndsWith(", "), "", ", ") & sStationColor & " " & sTenonOrientation
                                            End If
                                            sIncludedPartType = sPartType
                                        Else
                                            sIncludedStation = sStation
                                            sIncludedHead = sHead
                                            sIncludedPartType = sPartType
                                            sIncludedStationColor = sStationColor
                                            Exit For
                                        End If
                                    End If
                                End If
                            ' Mirrors the No Brackets stile case, but requires the bracketing flag
                            ' to be set.
                            Case "Stile - With Brackets - Active"
                                If bBracketing = True Then
                                    If sPartStyle = "Stile" Then
                                        If sTenonOrientation = "Top" Or sTenonOrientation = "Bottom" Then
                                            If sIncludedStation.Length = 0 Then
                                                sIncludedStation = sStation & " " & sTenonOrientation
                                                sIncludedHead = sHead & " " & sTenonOrientation
                                                sIncludedStationColor = sStationColor & " " & sTenonOrientation & ", "
                                            Else
                                                sIncludedStation &= ", " & sStation & " " & sTenonOrientation
                                                sIncludedHead &= ", " & sHead & " " & sTenonOrientation
                                                sIncludedStationColor &= If(sIncludedStationColor.EndsWith(", "), "", ", ") & sStationColor & " " & sTenonOrientation
                                            End If
                                            sIncludedPartType = sPartType
                                        Else
                                            sIncludedStation = sStation
                                            sIncludedHead = sHead
                                            sIncludedPartType = sPartType
                                            sIncludedStationColor = sStationColor
                                            Exit For
                                        End If
                                    End If
                                End If
                        End Select

                    End If
                Next
            End If
            ' Nothing is written unless a station was collected. An appended entry always holds at
            ' least its orientation, but a replacing row with an empty Station cell leaves this
            ' empty and drops the whole result.
            If sIncludedStation.Length > 0 Then
                AddNewPartInstruction(oPart, "Station", sIncludedStation)
                AddNewPartInstruction(oPart, "Station Color", sIncludedStationColor)
                AddNewPartInstruction(oPart, "Head", sIncludedHead)
                AddNewPartInstruction(oPart, "Tenon Part Type", sIncludedPartType)

                ' The collected part type is stored a second time, under this list's name.
                AddNewPartInstruction(oPart, "1310W - Sliding Door Tenoning Parts List", sIncludedPartType)
            End If

        End If

    End Sub

#End Region

End Class
