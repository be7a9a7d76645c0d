' Picks one tenon code for a bill-of-materials part from a table of candidate rows, records it on
' the part as instructions, and then prunes the table to the rows that agree with that choice.
' Each candidate is tested against several things: the part's description, type and class, the
' names of its assembly and parent assembly, and window answers such as product, model, hinging
' and hardware. If no row fits, None becomes the default, and wood parts may then take a
' length-based pick. The chosen code and an orientation label are written as part instructions.
' Rows with no tenon code pass their codes into a separate comma-joined instruction.
Imports System
Imports System.ComponentModel
Imports System.Data
Imports System.Math
Imports System.Windows.Forms
Imports TormeVex
Imports ZALDETIA.ClassLibrary
Imports ZALDETIA.DataAccessInterface
Imports WeltaRia
Partial Public Class BillOfMaterials
    Inherits GeneratedScript_BillOfMaterials
    ''' <summary>
    ''' oDT is both read and changed: rows are removed from it in place, so the same table object is
    ''' pruned when the method returns. Instructions are also added to oPart, while oWindow and
    ''' oAssembly are only read.
    ''' </summary>
    Private Sub GetStockedFinishedParts_GetTenonTypes(ByVal Common As VSACommon, ByVal oWindow As AWindow, ByVal oAssembly As CommonLibrary.MultilevelBom, ByVal oPart As CommonLibrary.MultilevelBomPart, ByVal oDT As DataTable)
        Dim bDoor As Boolean
        If GetInstructionValues(oPart.Instructions("Profile")) = "1071" Then bDoor = True
        Dim PartType As String = GetInstructionValues(oPart.Instructions("Part Type"))
        Dim PartClass As String = GetInstructionValues(oPart.Instructions("Part Class"))
        Dim CutLength As String = GetInstructionValues(oPart.Instructions("Cut Length"))
        ' The parent's Name is compared exactly in the sash cases below, while oAssembly.Name is
        ' matched by substring.
        Dim oParent As CommonLibrary.MultilevelBom = CSSharedFunctions.BOM_GetParentAssembly(Common, oAssembly)
        Dim ProductName As String = CSSharedFunctions.CustomString("ReturnWindowProductName", CType(Nothing, WeltaRia.VSACommon), CType(oWindow, Window))
        ' The "Model" answer under "Unit" is the value that the later push-out tests compare
        ' against "Push Out".
        Dim PushOut As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Model", True)
        Dim Hinging As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Hinging", True)
        Dim WindowHardware As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Hardware-Accessories", "Window Hardware", True)
        Dim PartDescription As String = oPart.Description
        Dim PartOrientation As String = ""
        Dim DR As DataRow
        Dim TenonType As String = ""
        Dim SillType As String
        Dim NoSill As String
        Dim DR1 As DataRow
        Dim TenonLength As Single, PartLength As Single
        Dim i As Integer
        ' Both slider checks are called, since Or does not short-circuit; the flag later filters
        ' out B- and T-prefixed codes for some parts.
        Dim bDoubleTripleSlider = CSSharedFunctions.CC_IsDoubleSlider(oWindow) Or CSSharedFunctions.CC_IsTripleSlider(oWindow)

        ' A table with exactly one row leaves the part and the table untouched: no tenon
        ' instruction is written and nothing is removed. An empty table is not caught here and
        ' goes on to the default handling below.
        If oDT.Rows.Count = 1 Then Exit Sub

        ' Each matching row overwrites TenonType and PartOrientation, so when several rows fit,
        ' the last one in table order wins. The exceptions are the cases that first check what is
        ' already chosen (SL, SD, None, LS, RS).
        For Each DR In oDT.Rows
            If Not DR("Tenon Type") Is Nothing AndAlso Not IsDBNull(DR("Tenon Type")) Then
                ' On double or triple sliders, this applies to non-wood parts and to any part
                ' whose description mentions Rail. For those parts, codes starting with B or T are
                ' skipped, so such rows can never be chosen.
                If bDoubleTripleSlider And (PartClass <> "Wood Part" Or PartDescription.Contains("Rail")) Then
                    If DR("Tenon Type").StartsWith("B") Or DR("Tenon Type").StartsWith("T") Then Continue For
                End If
                ' Codes not listed below fall through without effect, leaving any earlier choice
                ' in place.
                Select Case DR("Tenon Type")
                    Case Is = "ST"
                        ' A stile match comes from the description or from the sliding-window
                        ' translation; awnings with push-out multi hardware never take ST.
                        If (PartDescription.Contains("Stile") Or TranslateTenonTypes_SlidingWindows(oWindow, oAssembly, oPart, DR("Tenon Type"))) _
                            And Not (ProductName = "Awnings" And PushOut = "Push Out" And WindowHardware.Contains("Multi")) Then
                            TenonType = DR("Tenon Type") : PartOrientation = "Stile"
                        End If
                    Case Is = "RL"
                        If (PartDescription.Contains("Rail") Or PartDescription.Contains("Checkrail") Or TranslateTenonTypes_SlidingWindows(oWindow, oAssembly, oPart, DR("Tenon Type"))) _
                            And Not ProductName = "French Casement" _
                            And Not (ProductName = "Casement" And PushOut = "Push Out" And Not Hinging = "S" And WindowHardware.Contains("Multi") And CutLength <= 33.234375) Then
                            TenonType = DR("Tenon Type") : PartOrientation = "Rail"
                        End If

                    Case Is = "HD"
                        ' Jamb-family parts (stop, extension jamb, exterior casing, nosing, jamb)
                        ' take HD when the description names any of head, top, bottom or sill. All
                        ' other parts need head or top.
                        If (PartType.Contains("Stop") Or PartType.Contains("Extension Jamb") Or PartType.Contains("Exterior Casing") Or PartType.Contains("Nosing") Or PartType.Contains("Jamb")) Then
                            If (PartDescription.Contains("Head") Or PartDescription.Contains("Top") Or PartDescription.Contains("Bottom") Or PartDescription.Contains("Sill")) Then
                                TenonType = DR("Tenon Type") : PartOrientation = "Top"
                            End If
                        ElseIf PartDescription.Contains("Head") Or PartDescription.Contains("Top") Then
                            TenonType = DR("Tenon Type") : PartOrientation = "Top"
                        End If
                    Case Is = "SL"
                        ' SL is considered when the part has no Notch Length 1 instruction, or
                        ' when GetInstructionValues_Numeric on it yields a value that converts to
                        ' True.
                        If oPart.Instructions("Notch Length 1") Is Nothing OrElse GetInstructionValues_Numeric(oPart.Instructions("Notch Length 1")) Then
                            ' An already chosen BR or BCR is never replaced by SL.
                            If TenonType <> "BR" And TenonType <> "BCR" Then
                                ' Unlike HD, Nosing is not in this list, so a nosing part reaches
                                ' the ElseIf and needs sill or bottom in its description.
                                If (PartType.Contains("Stop") Or PartType.Contains("Extension Jamb") Or PartType.Contains("Exterior Casing") Or PartType.Contains("Jamb")) Then
                                    If (PartDescription.Contains("Head") Or PartDescription.Contains("Top") Or PartDescription.Contains("Bottom") Or PartDescription.Contains("Sill")) Then
                                        TenonType = DR("Tenon Type") : PartOrientation = "Bottom"
                                    End If
                                ElseIf PartDescription.Contains("Sill") Or PartDescription.Contains("Bottom") Then
                                    TenonType = DR("Tenon Type") : PartOrientation = "Bottom"
                                End If
                            End If
                        End If
                    Case Is = "SD"
                        If (PartDescription.Contains("Left") Or PartDescription.Contains("Right") Or PartDescription.Contains("Side")) Then
                            SillType = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow.ParentWrapping, "Casing-Jambs-Trim", "Door Sill", True)
                            ' SD only replaces a choice that is not LS or RS, so an earlier left
                            ' or right code survives a later SD row.
                            If TenonType <> "LS" And TenonType <> "RS" Then TenonType = DR("Tenon Type") : PartOrientation = "Side"
                        End If
                    Case Is = "None"
                        ' None is taken only while nothing has been chosen yet, and a later
                        ' matching row can still replace it.
                        If TenonType = "" Then
                            If (PartDescription.Contains("Left") Or PartDescription.Contains("Right") Or PartDescription.Contains("Side")) And PartDescription.Contains("Jamb") Then
                                NoSill = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow.ParentWrapping, "Casing-Jambs-Trim", "Door Sill", True)
                                ' The side jamb gets None in two cases: the parent wrapping's Door
                                ' Sill answer is No Sill, or the part's own Tenon Type instruction
                                ' already reads None.
                                If NoSill = "No Sill" Or GetInstructionValues(oPart.Instructions("Tenon Type")) = "None" Then
                                    TenonType = DR("Tenon Type") : PartOrientation = "Side"
                                End If
                            End If
                        End If
                    Case Is = "LS"
                        ' A Left description is blocked when SD was already chosen. In that case
                        ' the ElseIf still applies, so if the part's Tenon Type instruction reads
                        ' Left, SD is replaced.
                        If PartDescription.Contains("Left") And Not TenonType = "SD" Then
                            TenonType = DR("Tenon Type") : PartOrientation = "Left"
                        ElseIf GetInstructionValues(oPart.Instructions("Tenon Type")) = "Left" Then
                            TenonType = DR("Tenon Type") : PartOrientation = "Left"
                        End If
                    Case Is = "RS"
                        ' Mirrors the LS case for right-side parts and the Right instruction
                        ' value.
                        If PartDescription.Contains("Right") And Not TenonType = "SD" Then
                            TenonType = DR("Tenon Type") : PartOrientation = "Right"
                        ElseIf GetInstructionValues(oPart.Instructions("Tenon Type")) = "Right" Then
                            TenonType = DR("Tenon Type") : PartOrientation = "Right"
                        End If
                    Case Is = "HS"
                        ' For jamb-family parts, HS follows the HD rules but without Nosing. Other
                        ' parts need head or sill, and both ends get one shared label.
                        If (PartType.Contains("Stop") Or PartType.Contains("Extension Jamb") Or PartType.Contains("Exterior Casing") Or PartType.Contains("Jamb")) Then
                            If (PartDescription.Contains("Head") Or PartDescription.Contains("Top") Or PartDescription.Contains("Bottom") Or PartDescription.Contains("Sill")) Then
                                TenonType = DR("Tenon Type") : PartOrientation = "Top/Bottom"
                            End If
                        ElseIf PartDescription.Contains("Head") Or PartDescription.Contains("Sill") Then
                            TenonType = DR("Tenon Type") : PartOrientation = "Top/Bottom"
                        End If
                    Case Is = "BLS"
                        ' The sash cases share one pattern. The description must name the side,
                        ' and either the parent must be named exactly Sash - Bottom or Sash - Top,
                        ' or the assembly name must contain Bottom or Top. Otherwise the
                        ' sliding-window translation alone can accept the code, whatever the
                        ' description says.
                        If (PartDescription.Contains("Left") And (oParent.Name = "Sash - Bottom" Or oAssembly.Name.Contains("Bottom"))) _
                        Or TranslateTenonTypes_SlidingWindows(oWindow, oAssembly, oPart, DR("Tenon Type")) Then
                            TenonType = DR("Tenon Type") : PartOrientation = "Left-Bottom Sash"
                        End If
                    Case Is = "BRS"
                        If (PartDescription.Contains("Right") And (oParent.Name = "Sash - Bottom" Or oAssembly.Name.Contains("Bottom"))) _
                        Or TranslateTenonTypes_SlidingWindows(oWindow, oAssembly, oPart, DR("Tenon Type")) Then
                            TenonType = DR("Tenon Type") : PartOrientation = "Right-Bottom Sash"
                        End If
                    Case Is = "TLS"
                        If (PartDescription.Contains("Left") And (oParent.Name = "Sash - Top" Or oAssembly.Name.Contains("Top"))) _
                        Or TranslateTenonTypes_SlidingWindows(oWindow, oAssembly, oPart, DR("Tenon Type")) Then
                            TenonType = DR("Tenon Type") : PartOrientation = "Left-Top Sash"
                        End If
                    Case Is = "TRS"
                        If (PartDescription.Contains("Right") And (oParent.Name = "Sash - Top" Or oAssembly.Name.Contains("Top"))) _
                        Or TranslateTenonTypes_SlidingWindows(oWindow, oAssembly, oPart, DR("Tenon Type")) Then
                            TenonType = DR("Tenon Type") : PartOrientation = "Right-Top Sash"
                        End If
                    Case Is = "STR"
                        If (PartDescription.Contains("Top") And (oParent.Name = "Sash - Top" Or oAssembly.Name.Contains("Top"))) _
                        Or TranslateTenonTypes_SlidingWindows(oWindow, oAssembly, oPart, DR("Tenon Type")) Then
                            TenonType = DR("Tenon Type") : PartOrientation = "Right-Top Sash"
                        End If
                    Case Is = "SBR"
                        If (PartDescription.Contains("Bottom") And (oParent.Name = "Sash - Top" Or oAssembly.Name.Contains("Top"))) _
                        Or TranslateTenonTypes_SlidingWindows(oWindow, oAssembly, oPart, DR("Tenon Type")) Then
                            TenonType = DR("Tenon Type") : PartOrientation = "Right-Top Sash"
                        End If
                    Case Is = "OTR"
                        If (PartDescription.Contains("Top") And (oParent.Name = "Sash - Top" Or oAssembly.Name.Contains("Top"))) _
                        Or TranslateTenonTypes_SlidingWindows(oWindow, oAssembly, oPart, DR("Tenon Type")) Then
                            TenonType = DR("Tenon Type") : PartOrientation = "Right-Top Sash"
                        End If
                    Case Is = "OBR"
                        If (PartDescription.Contains("Bottom") And (oParent.Name = "Sash - Bottom" Or oAssembly.Name.Contains("Bottom"))) _
                        Or TranslateTenonTypes_SlidingWindows(oWindow, oAssembly, oPart, DR("Tenon Type")) Then
                            TenonType = DR("Tenon Type") : PartOrientation = "Right-Bottom Sash"
                        End If
                    Case Is = "OLS", "ORS", "SLS", "SRS"
                        ' These four codes depend only on the sliding-window translation, and all
                        ' of them receive the same label.
                        If TranslateTenonTypes_SlidingWindows(oWindow, oAssembly, oPart, DR("Tenon Type")) Then
                            TenonType = DR("Tenon Type") : PartOrientation = "Operating-Left Sash"
                        End If
                    Case Is = "T1"
                        ' T1 needs only the presence of a Radius instruction, not its value.
                        If Not oPart.Instructions("Radius") Is Nothing Then
                            TenonType = DR("Tenon Type") : PartOrientation = "Radius"
                        End If
                    Case Is = "TR"
                        ' Besides the top-sash names, a parent named exactly Sash also qualifies.
                        If (PartDescription.Contains("Top") Or PartDescription.Contains("Head")) And _
                            (oParent.Name = "Sash - Top" Or oAssembly.Name.Contains("Top") Or oParent.Name = "Sash") Then
                            TenonType = DR("Tenon Type") : PartOrientation = "Top Rail-Top Sash"
                        End If
                    Case Is = "BR"
                        ' Same as TR for the bottom end; a sill description also counts here.
                        If (PartDescription.Contains("Bottom") Or PartDescription.Contains("Sill")) And _
                            (oParent.Name = "Sash - Bottom" Or oAssembly.Name.Contains("Bottom") Or oParent.Name = "Sash") Then
                            TenonType = DR("Tenon Type") : PartOrientation = "Bottom Rail-Bottom Sash"
                        End If
                    Case Is = "TCR"
                        ' The check-rail codes need the sash position from the parent or assembly
                        ' name; TCR also accepts top or sill in the description.
                        If (PartDescription.Contains("Top") Or PartDescription.Contains("Sill") Or PartDescription.Contains("Check")) And _
                            (oParent.Name = "Sash - Top" Or oAssembly.Name.Contains("Top")) Then
                            TenonType = DR("Tenon Type") : PartOrientation = "Check Rail-Top Sash"
                        End If
                    Case Is = "BCR"
                        If (PartDescription.Contains("Check") Or PartDescription.Contains("Head")) And _
                            (oParent.Name = "Sash - Bottom" Or oAssembly.Name.Contains("Bottom")) Then
                            TenonType = DR("Tenon Type") : PartOrientation = "Check Rail-Bottom Sash"
                        End If
                    Case Is = "OCR", "SCR"
                        If TranslateTenonTypes_SlidingWindows(oWindow, oAssembly, oPart, DR("Tenon Type")) Then
                            TenonType = DR("Tenon Type") : PartOrientation = "Check Rail"
                        End If

                    Case Is = "CTR"
                        ' The C and P rail codes pick the sash by Left or Right in the parent or
                        ' assembly name rather than by Top or Bottom.
                        If PartDescription.Contains("Top") And (oParent.Name = "Sash - Left" Or oAssembly.Name.Contains("Left")) Then
                            TenonType = DR("Tenon Type") : PartOrientation = "Top Rail-Secondary Sash"
                        End If
                    Case Is = "CBR"
                        If PartDescription.Contains("Bottom") And (oParent.Name = "Sash - Left" Or oAssembly.Name.Contains("Left")) Then
                            TenonType = DR("Tenon Type") : PartOrientation = "Bottom Rail-Secondary Sash"
                        End If
                    Case Is = "PTR"
                        If PartDescription.Contains("Top") And (oParent.Name = "Sash - Right" Or oAssembly.Name.Contains("Right")) Then
                            TenonType = DR("Tenon Type") : PartOrientation = "Top Rail-Primary Sash"
                        End If
                    Case Is = "PBR"
                        If PartDescription.Contains("Bottom") And (oParent.Name = "Sash - Right" Or oAssembly.Name.Contains("Right")) Then
                            TenonType = DR("Tenon Type") : PartOrientation = "Bottom Rail-Primary Sash"
                        End If
                    Case Is = "TLBR"
                        ' TLBR applies only to push-out units. It takes the top part when hinged
                        ' L, the bottom part when hinged R, and the right part when hinged V with
                        ' multi hardware.
                        If PushOut = "Push Out" And _
                            ((PartDescription.Contains("Top") And Hinging = "L") _
                            Or (PartDescription.Contains("Bottom") And Hinging = "R") _
                            Or (PartDescription.Contains("Right") And Hinging = "V" And WindowHardware.Contains("Multi"))) Then
                            TenonType = DR("Tenon Type") : PartOrientation = "Rail"
                        End If
                    Case Is = "TRBL"
                        ' TRBL is the mirror of TLBR: top with R, bottom with L, and the left part
                        ' with V and multi hardware.
                        If PushOut = "Push Out" And _
                            ((PartDescription.Contains("Top") And Hinging = "R") _
                            Or (PartDescription.Contains("Bottom") And Hinging = "L") _
                            Or (PartDescription.Contains("Left") And Hinging = "V" And WindowHardware.Contains("Multi"))) Then
                            TenonType = DR("Tenon Type") : PartOrientation = "Rail"
                        End If
                End Select
            End If
        Next
        If TenonType = "" Then                      ' we didn't find a Tenon Type in the SubPartLength Datatable, now pick a default tenon type
            ' None is the default for every part class; only wood parts go on to the length-based
            ' pick below.
            TenonType = "None"
            If PartClass = "Wood Part" Then
                ' The first qualifying row whose code is None ends the scan with None. Otherwise a
                ' later fitting row overwrites an earlier one, as in the main loop.
                For Each DR1 In oDT.Rows
                    ' Only rows with a numeric Part Length are considered; the others are skipped.
                    If Not DR1("Tenon Type") Is Nothing AndAlso Not DR1("Part Length") Is Nothing AndAlso Not IsDBNull(DR1("Part Length")) AndAlso IsNumeric(DR1("Part Length")) Then
                        If DR1("Tenon Type") = "None" Then TenonType = DR1("Tenon Type") : Exit For
                        PartLength = DR1("Part Length") : TenonLength = GetInstructionValues_Numeric(oPart.Instructions("Cut Length"))
                        ' A row qualifies when its Part Length exceeds the part's cut length by at
                        ' least 14. For example, Part Length 50 with cut length 36 gives 36 >= 36
                        ' and qualifies, while a cut length of 37 does not.
                        If PartLength - 14 >= TenonLength Then
                            If PartDescription.Contains("Head") Or PartDescription.Contains("Sill") Then
                                ' Head and sill parts can only take SD here, while side parts can
                                ' only take HD or SL.
                                If DR1("Tenon Type") = "SD" Then TenonType = DR1("Tenon Type") : PartOrientation = "Head/Sill"
                            ElseIf PartDescription.Contains("Left") Or PartDescription.Contains("Right") Or PartDescription.Contains("Side") Then
                                If (DR1("Tenon Type") = "HD" Or DR1("Tenon Type") = "SL") Then TenonType = DR1("Tenon Type") : PartOrientation = "Side"
                            End If
                        End If
                    End If
                Next
            End If
        End If

        ' If PartOrientation is empty, Contains("") is True, so this branch is skipped and the
        ' ElseIf handles the empty case. A non-empty orientation not already in the part type gets
        ' the part type appended, so Rail with part type Sash Part gives "Rail Sash Part".
        If GetInstructionValues(oPart.Instructions("Separate by Orientation")) = "True" And Not GetInstructionValues(oPart.Instructions("Part Type")).Contains(PartOrientation) Then
            PartOrientation = PartOrientation & " " & GetInstructionValues(oPart.Instructions("Part Type"))
        ElseIf GetInstructionValues(oPart.Instructions("Separate by Orientation")) = "True" And PartOrientation = "" Then
            PartOrientation = GetInstructionValues(oPart.Instructions("Part Orientation")) & " " & GetInstructionValues(oPart.Instructions("Part Type"))
            ' With an empty table the loop chose nothing, so the part's Part Orientation value
            ' replaces the None default as the tenon code.
            If TenonType = "None" And oDT.Rows.Count = 0 Then TenonType = GetInstructionValues(oPart.Instructions("Part Orientation"))
        Else
            ' Reached when separation by orientation is off, or when the part type already
            ' contains the orientation. The computed orientation is then replaced by the part
            ' type, or by the template part type when that instruction exists.
            PartOrientation = GetInstructionValues(oPart.Instructions("Part Type"))
            If Not oPart.Instructions("BOM_Template Part Type") Is Nothing Then PartOrientation = GetInstructionValues(oPart.Instructions("BOM_Template Part Type"))
        End If

        If PartClass = "Wood Part" Then
            ' Wood parts keep an existing Tenon Type instruction and only store the orientation
            ' label when there is none; the chosen code goes to the Trackpoint instruction. Other
            ' parts store the code itself under Tenon Type.
            If oPart.Instructions("Tenon Type") Is Nothing Then AddNewPartInstruction(oPart, "Tenon Type", PartOrientation)
            AddNewPartInstruction(oPart, "Tenon Type (Trackpoint)", TenonType)
        Else
            AddNewPartInstruction(oPart, "Tenon Type", TenonType)
        End If

        ' Rows are visited from last to first so that RemoveAt does not shift rows still waiting
        ' to be checked.
        For i = oDT.Rows.Count - 1 To 0 Step -1
            ' TenonFound is assigned on every pass, so the value it carries over from the previous
            ' row never matters.
            Dim TenonFound As Integer
            ' Despite its name, TenonFound is 1 when the row's code differs from the chosen one,
            ' and 0 when it matches or is DBNull. OrElse keeps DBNull out of the string
            ' comparison.
            If IsDBNull(oDT.Rows(i)("Tenon Type")) OrElse Not oDT.Rows(i)("Tenon Type") <> TenonType Then TenonFound = 0 Else TenonFound = 1

            ' Rows whose code differs from the chosen one are removed, except a None row on a wood
            ' part. Matching rows and rows without a code stay.
            If TenonFound AndAlso Not (oDT.Rows(i)("Tenon Type") = "None" And PartClass = "Wood Part") Then              ' if we found a bliss tenon type remove any other nonblisss tenon types
                oDT.Rows.RemoveAt(i)
            Else
                ' Rows that have no tenon code but do have a Code have that code collected on the
                ' part.
                If IsDBNull(oDT.Rows(i)("Tenon Type")) AndAlso Not IsDBNull(oDT.Rows(i)("Code")) AndAlso Not oDT.Rows(i)("Code") Is Nothing Then
                    If oPart.Instructions("BOM_TenonType IsDBNull") Is Nothing Then
                        AddNewPartInstruction(oPart, "BOM_TenonType IsDBNull", oDT.Rows(i)("Code"))
                    Else    'OK since this alternate value hasn't been assigned to trackpoint define yet we can concatenate here
                        ' Because rows are walked backwards, codes join in reverse table order:
                        ' code A on row 1 and code B on row 3 give "B, A".
                        oPart.Instructions("BOM_TenonType IsDBNull").Value &= ", " & oDT.Rows(i)("Code")
                    End If
                End If
            End If
        Next
    End Sub

End Class
