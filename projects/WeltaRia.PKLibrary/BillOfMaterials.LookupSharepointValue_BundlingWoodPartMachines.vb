' For a wood part with a profile, this looks up the bundling machine rows for that profile and
' adds instructions to the part for each row whose bundling orientation fits it. A row is first
' accepted through a chain of part type and orientation matches. Answers read from the first
' window's "Component Parts" questions can then reject it, and for profile 2824 a width comparison
' can force it back on. Accepted rows add an orientation instruction and a sequence-numbered
' machine instruction, and the table is disposed after all rows are read.
Imports System.Math
Imports TormeVex

Partial Public Class BillOfMaterials
    Inherits GeneratedScript_BillOfMaterials

#Region "Bill Of Material Tables & Instruction Tables"

    Private Sub LookupSharepointValue_BundlingWoodPartMachines(ByVal Common As VSACommon, ByVal oPart As TormeVex.MultilevelBomPart)
        ' The comparison is exact and case-sensitive, so any other part class returns without
        ' adding anything.
        If Me.GetInstructionValues(oPart.Instructions.Item("Part Class")) <> "Wood Part" Then Exit Sub

        Dim sProfile As String = Me.GetInstructionValues(oPart.Instructions.Item("Profile"))
        ' Part type and orientation are upper-cased to match the upper-cased row orientation,
        ' while the profile keeps its case for the lookup and the "2824" comparison.
        Dim sPartType As String = Me.GetInstructionValues(oPart.Instructions.Item("Part Type")).ToUpper()
        Dim sPartOrientation As String = Me.GetInstructionValues(oPart.Instructions.Item("Part Orientation")).ToUpper()

        ' An empty profile skips the lookup entirely, so nothing is added.
        If sProfile.Length > 0 Then
            Dim tbBundlingWoodPartMachines As DataTable = CSSharedFunctions.BOM_GetBundlingWoodPartMachines(Me.LibraryObject, sProfile)
            If tbBundlingWoodPartMachines Is Nothing = False Then
                For Each oRow As DataRow In tbBundlingWoodPartMachines.Rows
                    If oRow Is Nothing = False AndAlso _
                            oRow.Item("Bundling Orientation") Is Nothing = False Then
                        'Only Add Machine to BOM if Part Orientation includes Bundling Orientation
                        Dim sBundlingOrientation As String = oRow.Item("Bundling Orientation").ToString().ToUpper()
                        Dim bValidBundling As Boolean = False
                        ' Rows are matched here on part type only. A row matched here skips
                        ' the lock and screen checks below.
                        If sPartType.Contains(sBundlingOrientation) = True Or sPartType = sBundlingOrientation Then
                            bValidBundling = True
                        ElseIf (sPartOrientation.StartsWith("LEFT") = True And sBundlingOrientation.StartsWith("LEFT") = True) Or (sPartOrientation.StartsWith("RIGHT") = True And sBundlingOrientation.StartsWith("RIGHT") = True) Then
                            bValidBundling = True

                            If oRow.Item("Instruction") Is Nothing = False Then
                                If oRow.Item("Instruction").ToString().ToUpper() = "LOCK PREP" Then
                                    ' The window answer wins, and the part's own "For Lock Side"
                                    ' instruction is used only when that answer is empty; "No" or
                                    ' still empty cancels the match.
                                    Dim sSideForLock As String = GetQuestionCurrentBackEndValue(Common.Windows.Item(0), "Component Parts", "For Lock Side", True, "")
                                    If sSideForLock.Length = 0 Then
                                        sSideForLock = Me.GetInstructionValues(oPart.Instructions.Item("For Lock Side"))
                                    End If
                                    If sSideForLock = "No" Or sSideForLock = "" Then bValidBundling = False
                                ElseIf oRow.Item("Instruction").ToString().ToUpper() = "SCREEN PREP" Then
                                    Dim sScreenPrep As String = GetQuestionCurrentBackEndValue(Common.Windows.Item(0), "Component Parts", "Screen Prep", True, "")
                                    ' Only an exact "No" cancels, so an empty screen prep answer
                                    ' keeps the match.
                                    If sScreenPrep = "No" Then bValidBundling = False
                                End If
                            End If
                        ElseIf sPartOrientation.Contains(sBundlingOrientation) Or (sPartOrientation = "SILL" And sBundlingOrientation = "OPERATOR COVER") Then
                            ' Sill parts accept operator cover rows here, and the next branch
                            ' accepts the reverse pairing.
                            bValidBundling = True
                        ElseIf sPartType = "OPERATOR COVER" And sBundlingOrientation = "SILL" Then
                            bValidBundling = True
                        ElseIf sPartType.Contains("SILL") And sBundlingOrientation.Contains("SILL") Then
                            bValidBundling = True
                        End If

                        ' These checks run for every row, whichever branch matched, so they can
                        ' also cancel a part-type match; an empty unit type answer keeps the
                        ' match.
                        If oRow.Item("Instruction").ToString().ToUpper = "FRENCH CASEMENT" Then
                            Dim sUnitType As String = GetQuestionCurrentBackEndValue(Common.Windows.Item(0), "Component Parts", "Type of Unit", True, "")
                            If sUnitType.Length > 0 And sUnitType <> "French Casement" Then bValidBundling = False
                        End If
                        If oRow.Item("Instruction").ToString().ToUpper = "DADO" Then
                            Dim sPrepForOperator As String = GetQuestionCurrentBackEndValue(Common.Windows.Item(0), "Component Parts", "Prep For Operator", True, "")
                            ' Only the exact answer "None" cancels the row.
                            If sPrepForOperator = "None" Then bValidBundling = False
                        End If
                        If sProfile = "2824" Then  'Occasionally 113.evdavik creates a sub where the Part Width is smaller than its trackpoint on a wood sill so the bottom is longer than the top...the spirit of this part as a straight cut no longer applies in this case
                            Dim sngWidth As Single = GetInstructionValues_Numeric(oPart.Instructions.Item("Part Width"))
                            Dim sngTWidth As Single = GetInstructionValues_Numeric(oPart.Instructions.Item("Part Width (Trackpoint)"))
                            ' This runs after every cancelling check, so when the trackpoint width
                            ' exceeds the part width (say 30 against 28) the row is accepted even
                            ' if no orientation matched or a check rejected it.
                            If sngWidth > 0 AndAlso sngTWidth > 0 AndAlso sngTWidth > sngWidth Then bValidBundling = True
                        End If

                        If bValidBundling = True Then
                            ' This is added once for each accepted row, so several accepted rows
                            ' each add it.
                            AddNewPartInstruction(oPart, "Bundling Orientation", sBundlingOrientation)
                            If oRow.Item("Machine") Is Nothing = False AndAlso _
                                    oRow.Item("Sequence") Is Nothing = False AndAlso _
                                    oRow.Item("Instruction") Is Nothing = False Then
                                ' The name carries the row's sequence; for example, Sequence 3,
                                ' Machine "M1" and Instruction "DADO" give "Bundling Wood Part
                                ' Machine 3" with value "M1-DADO".
                                AddNewPartInstruction(oPart, "Bundling Wood Part Machine " & oRow.Item("Sequence").ToString(), oRow.Item("Machine").ToString() & "-" & oRow.Item("Instruction").ToString())
                            End If
                        End If
                    End If
                Next oRow
                ' Disposal happens only when the lookup returned a table, after every row has been
                ' processed.
                tbBundlingWoodPartMachines.Dispose()
            End If
        End If
    End Sub


#End Region

End Class
