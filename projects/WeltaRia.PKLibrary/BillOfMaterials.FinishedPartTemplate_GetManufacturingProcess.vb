' Narrows a table of candidate finished-part templates for one bill-of-materials part down to at
' most one row, deleting rows whose manufacturing process does not fit the part. First it drops
' rows with unknown process abbreviations. Then it drops rows whose radius or straight process
' disagrees with whether the part carries a Radius instruction. If more than one row remains, it
' gathers fingerjoint and species settings from assembly instructions, part instructions and
' window questions, then tests each process in a fixed order, so each test sees only the rows
' earlier tests left. Each batch of removals is passed to AddNewPartInstruction with the removed
' Template IDs in front of a reason, and a final step keeps only the first row if several survive.
Imports TormeVex
Imports ZALDETIA.Systems.Utility
Imports ZALDETIA.WindowClassLibrary

Partial Public Class BillOfMaterials
    Inherits GeneratedScript_BillOfMaterials

    ''' <summary>
    ''' Works on oDT in place and leaves it with zero or one row. Reads the columns Manufacturing
    ''' Process Abbreviation, Manufacturing Process and Template ID. The G test also reads a second
    ''' table from CSSharedFunctions.BOM_GetFinishedPart for the same profile with Pine on both
    ''' sides.
    ''' </summary>
    Private Sub FinishedPartTemplate_GetManufacturingProcess(ByVal Common As ParadigmPlus.VSACommon, ByVal oWindow As ParadigmPlus.AWindow, ByVal oAssembly As MultilevelBom, ByVal oPart As MultilevelBomPart, ByVal oDT As DataTable)

        'Remove all bad things from the datatable

        Dim strErrorMessage As String = ""

        ' oRadius is the only radius signal here. Its presence marks the part as a radius part for
        ' the straight/radius pass, and its value feeds the RLV radius check.
        Dim oRadius As MultilevelBomInstruction = oPart.Instructions("Radius")
        Dim bAllowSashException As Boolean


        ' Loops from the last row to the first because RemoveAt shifts every later row down;
        ' walking forward would skip the row after each removal.
        For i As Integer = oDT.Rows.Count - 1 To 0 Step -1
            Dim bBadApplication As Boolean = False

            ' A DataRow item holds DBNull.Value rather than Nothing for an empty cell, so an empty
            ' abbreviation passes this test. Its ToString is empty and lands in Case Else, so the
            ' row is still removed.
            If Not oDT.Rows(i)("Manufacturing Process Abbreviation") Is Nothing Then
                Select Case oDT.Rows(i)("Manufacturing Process Abbreviation").ToString
                    ' The eleven abbreviations in these two cases are the only ones the later
                    ' sections test, each in its own section. Matching is on the exact text, so a
                    ' value with a trailing space counts as unknown.
                    Case "RLV", "RGU", "RGV"
                        'No Worries, these mfg processes are only for radius
                    Case "M", "R", "N", "F", "SG", "G", "T", "VGF"
                        'No worries because these mfg processes are checked below.
                    Case Else
                        bBadApplication = True
                End Select
            Else
                bBadApplication = True
            End If

            If bBadApplication Then
                ' The reason text is set only once, and each later bad row just prepends its
                ' Template ID. With bad rows at indexes 5 and 2 holding T5 and T2, the backward
                ' loop builds "T5, MFG Process Unknown" and then "T2, T5, MFG Process Unknown", so
                ' the IDs read in table order.
                If strErrorMessage = "" Then strErrorMessage = "MFG Process Unknown"

                If Not oDT.Rows(i)("Template ID") Is Nothing Then strErrorMessage = oDT.Rows(i)("Template ID").ToString & ", " & strErrorMessage

                oDT.Rows.RemoveAt(i)

            End If
        Next

        ' One instruction covers the whole pass rather than one per row, and it is added only when
        ' at least one row was removed.
        If strErrorMessage <> "" Then
            Call AddNewPartInstruction(oPart, "BOM_Excluded MFG Process MISC", strErrorMessage)
        End If
        ' Reset so the radius pass starts its own message instead of extending the one just
        ' recorded.
        strErrorMessage = ""


        ' Second pass: a row is kept only when its full Manufacturing Process text contains Radius
        ' exactly when the part has a Radius instruction. Every row reaching it already has one of
        ' the eleven known abbreviations.
        For i As Integer = oDT.Rows.Count - 1 To 0 Step -1
            Dim bBadApplication As Boolean = False

            ' An empty cell comes back as DBNull and not Nothing, so it reaches the Contains test
            ' as empty text and is judged a straight process.
            If Not oDT.Rows(i)("Manufacturing Process") Is Nothing Then
                If oDT.Rows(i)("Manufacturing Process").ToString.Contains("Radius") Then
                    If oRadius Is Nothing Then
                        bBadApplication = True
                    Else
                        'ok!
                    End If
                Else
                    If Not oRadius Is Nothing Then
                        bBadApplication = True
                    Else
                        'ok!
                    End If
                End If
            Else
                bBadApplication = True
            End If

            If bBadApplication Then
                ' The reason depends only on the part, not the row, so it is picked once: a
                ' straight part removes radius rows and a radius part removes straight rows.
                If strErrorMessage = "" Then
                    If oRadius Is Nothing Then
                        strErrorMessage = "Straight Part, Removed Radius Templates"
                    Else
                        strErrorMessage = "Radius Part, Removed Straight Templates"
                    End If
                End If

                If Not oDT.Rows(i)("Template ID") Is Nothing Then strErrorMessage = oDT.Rows(i)("Template ID").ToString & ", " & strErrorMessage

                oDT.Rows.RemoveAt(i)

            End If
        Next

        If strErrorMessage <> "" Then
            Call AddNewPartInstruction(oPart, "BOM_Excluded MFG Process MISC", strErrorMessage)
        End If
        strErrorMessage = ""

        ' One remaining row is already the answer. Zero rows falls through both branches, so
        ' nothing more is tested or recorded and the table stays empty.
        If oDT.Rows.Count = 1 Then
            Exit Sub
        ElseIf oDT.Rows.Count > 1 Then
            ' A blank "Frame Fingerjoints" takes the "Fingerjoint Frame" answer.
            ' strFingerJointFrameYesNo keeps that raw answer, and the SG check reads it
            ' directly.
            Dim strFrameFingerJointsYesNO As String = GetInstructionValues(oAssembly.Instructions("Frame Fingerjoints"))
            Dim strFingerJointFrameYesNo As String = GetInstructionValues(oAssembly.Instructions("Fingerjoint Frame"))
            If strFrameFingerJointsYesNO = "" Then strFrameFingerJointsYesNO = strFingerJointFrameYesNo
            ' The sash and exterior casing flags start as raw assembly answers and may be
            ' overwritten by the fingerjoint option handling below.
            Dim strSashFingerJointsYesNO As String = GetInstructionValues(oAssembly.Instructions("Fingerjoint Sash"))
            Dim strExtCasingFingerJointsYesNo As String = GetInstructionValues(oAssembly.Instructions("Exterior Casing/Accessories Fingerjoints"))
            ' The last three answers are held as Object, so their comparisons with text, and the
            ' Contains call on the FSC value, are resolved at run time.
            Dim strFingerjoints As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Component Parts", "Fingerjoints", True, "")
            Dim strFingerjointStandardSpecify As Object = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Species-Finish-Color", "Fingerjoints", True, "")
            Dim strSpeciesFinishfscDDL As Object = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Species-Finish-Color", "FSC Unit", True, "")
            Dim strSpeciesFinishChangeSpeciesDDL As Object = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Species-Finish-Color", "Change Species", True, "")

            Dim strProfile As String = ""
            ' Profile is read only when the Unit group and its Profile question both exist and the
            ' question is visible. Otherwise strProfile stays empty and the SPSS test below is
            ' false.
            If Not oWindow.QuestionGroups("Unit") Is Nothing AndAlso _
                Not oWindow.QuestionGroups("Unit").Questions("Profile") Is Nothing AndAlso _
                oWindow.QuestionGroups("Unit").Questions("Profile").Visible _
                    Then
                strProfile = oWindow.QuestionGroups("Unit").Questions("Profile").CurrentStringValue.ToString
            End If

            ' Covers stiles on exterior, sliding, folding, multi-slide and swinging-door-transom
            ' units, or on units whose Profile answer contains SPSS. And and Or do not
            ' short-circuit, so every CC_Is check runs even when the part is not a stile. The G
            ' and N tests read this flag.
            Dim BoolNoFingerjointsException As Boolean = (GetInstructionValues(oPart.Instructions("Part Type")).Contains("Stile")) And (CSSharedFunctions.CC_IsExteriorDoor(oWindow) Or CSSharedFunctions.CC_IsSlidingDoor(oWindow) Or CSSharedFunctions.CC_IsFoldingDoorOrWindow(oWindow) Or CSSharedFunctions.CC_IsMultiSlide(oWindow) Or CSSharedFunctions.CC_IsSwingingDoorTransom(oWindow) Or strProfile.Contains("SPSS"))
            ' Rails join the exception only on swinging door transoms; this line can only turn the
            ' flag on, never off.
            If (GetInstructionValues(oPart.Instructions("Part Type")).Contains("Rail")) And (CSSharedFunctions.CC_IsSwingingDoorTransom(oWindow)) Then BoolNoFingerjointsException = True

            If GetInstructionValues(oPart.Instructions("Profile")) = "1982" Or GetInstructionValues(oPart.Instructions("Profile")) = "1987" Then
                bAllowSashException = True
            End If

            Dim strInteriorSpecies As String = GetInstructionValues(oPart.Instructions("Interior Species"))
            Dim strExteriorSpecies As String = GetInstructionValues(oPart.Instructions("Exterior Species"))
            Dim strInteriorfinish As String = GetInstructionValues(oPart.Instructions("Interior Finish"))
            Dim strExteriorFinish As String = GetInstructionValues(oPart.Instructions("Exterior Finish"))

            ' Falls back from the part's own Species to Interior Species and then to Exterior
            ' Species; the F and N tests use this merged value for their Pine checks.
            Dim strSpecies As String = GetInstructionValues(oPart.Instructions("Species"))
            If strSpecies = "" Then strSpecies = strInteriorSpecies
            If strSpecies = "" Then strSpecies = strExteriorSpecies

            ' bIsFrame needs the exact name Frame. bIsSash matches any name containing Sash or
            ' Panel, or any assembly at all on a stand-alone panel insert unit, so both flags can
            ' be true together.
            Dim bIsFrame As Boolean = oAssembly.Name = "Frame"
            Dim bIsSash As Boolean = oAssembly.Name.Contains("Sash") Or oAssembly.Name.Contains("Panel") Or CSSharedFunctions.CC_IsStandAloneComponentPartsPanelInsert(oWindow)

            Dim strPartType As String = GetInstructionValues(oPart.Instructions("Part Type"))
            Dim strThisProfile As String = GetInstructionValues(oPart.Instructions("Profile"))

            'Fingerjoints (frame & mulls)
            If strFingerjointStandardSpecify = "" And strFrameFingerJointsYesNO <> "" Then
                ' A blank species-finish fingerjoint answer takes the frame answer. Failing that,
                ' a Visible Interior change of species over a Pine exterior becomes Standard
                ' Fingerjoints Exterior, a value the M test checks later. A non-blank answer is
                ' left alone.
                strFingerjointStandardSpecify = strFrameFingerJointsYesNO
            ElseIf strFingerjointStandardSpecify = "" And strSpeciesFinishChangeSpeciesDDL = "Visible Interior" And strExteriorSpecies = "Pine" Then 'has fingerjoints, and when units are built with different species
                strFingerjointStandardSpecify = "Standard Fingerjoints Exterior"
            End If

            ' The option now sets the three effective flags. With "Entire Unit No Fingerjoints
            ' (visible parts)", only parts whose Non-Visible Part instruction reads True keep
            ' fingerjoints; every other part gets No on all three.
            If strFingerjointStandardSpecify = "Entire Unit No Fingerjoints (visible parts)" Then 'Fingerjoints?

                'Fingerjointed that are not, and can not be visible (i.e. extension jambs in lite ex door)
                If GetInstructionValues(oPart.Instructions("Non-Visible Part")) = "True" Then
                    strSashFingerJointsYesNO = "Yes"
                    strFrameFingerJointsYesNO = "Yes"
                    strExtCasingFingerJointsYesNo = "Yes"
                Else
                    strSashFingerJointsYesNO = "No"
                    strFrameFingerJointsYesNO = "No"
                    strExtCasingFingerJointsYesNo = "No"
                End If

            ElseIf strFingerjointStandardSpecify = "Entire Unit No Fingerjoints" Then
                ' Plain "Entire Unit No Fingerjoints" switches all three off, with no visible-part
                ' exception.
                strSashFingerJointsYesNO = "No"
                strFrameFingerJointsYesNO = "No"
                strExtCasingFingerJointsYesNo = "No"

            ElseIf strFingerjoints = "Standard Fingerjoints" Or strFingerjointStandardSpecify = "Standard Fingerjoints" Then
                ' Either the Component Parts answer or the species-finish answer reading Standard
                ' Fingerjoints turns all three on. This branch is reached only when neither
                ' no-fingerjoint option matched.
                strSashFingerJointsYesNO = "Yes"
                strFrameFingerJointsYesNO = "Yes"
                strExtCasingFingerJointsYesNo = "Yes"

            ElseIf strFingerjointStandardSpecify = "Specify Fingerjoint Options" Then

                ' Under Specify Fingerjoint Options, any frame answer other than exactly No, blank
                ' included, becomes Yes. The exterior casing flag keeps its raw value.
                If strFrameFingerJointsYesNO = "No" Then
                    strFrameFingerJointsYesNO = "No"
                Else
                    strFrameFingerJointsYesNO = "Yes"
                End If

                ' A No to Fingerjoint Stiles turns sash fingerjoints off; any other answer leaves
                ' the sash flag as the assembly gave it.
                Dim strFingerJointStiles As Object = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Species-Finish-Color", "Fingerjoint Stiles", True, "")
                If strFingerJointStiles = "No" Then strSashFingerJointsYesNO = "No"

                ' Frame parts can then be set back to No one location at a time. Example:
                ' Fingerjoint Side Jamb = No on a Jamb whose orientation contains Left or Right
                ' gives No for that part only, while a head jamb keeps Yes. Only the first
                ' matching rule applies, and each rule targets a different part.
                If oAssembly.Name = "Frame" Then
                    Dim strPartOrientation As String = GetInstructionValues(oPart.Instructions("Part Orientation"))
                    Dim strFingerJointHeadJamb As String = GetInstructionValues(oAssembly.Instructions("Fingerjoint Head Jamb"))
                    Dim strFingerJointSideJamb As String = GetInstructionValues(oAssembly.Instructions("Fingerjoint Side Jamb"))
                    Dim strFingerJointSill As String = GetInstructionValues(oAssembly.Instructions("Fingerjoint Sill"))
                    Dim strFingerJointBlindstop As String = GetInstructionValues(oAssembly.Instructions("Fingerjoint Blindstop"))
                    'doors like lois full view where the frame parts are grooved to go in the wall and look at the door have no fingerjoints, but fingerjoins for everytihng on the other side
                    If strFingerJointHeadJamb = "No" And strPartType = "Jamb" And strPartOrientation = "Head" Then
                        strFrameFingerJointsYesNO = "No"
                    ElseIf strFingerJointSideJamb = "No" And strPartType = "Jamb" And (strPartOrientation.Contains("Left") Or strPartOrientation.Contains("Right")) Then
                        strFrameFingerJointsYesNO = "No"
                    ElseIf strFingerJointSill = "No" And strPartType = "Jamb" And strPartOrientation = "Sill" Then
                        strFrameFingerJointsYesNO = "No"
                    ElseIf strFingerJointBlindstop = "No" And strPartType = "Blindstop" Then
                        strFrameFingerJointsYesNO = "No"
                    End If
                End If

            Else
                ' Any other option, blank included, leaves the frame and casing flags as raw
                ' instruction values, which may be empty. Only the stiles answer can change the
                ' sash flag here.
                Dim strFingerJointStiles As Object = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Species-Finish-Color", "Fingerjoint Stiles", True, "")
                If strFingerJointStiles = "No" Then strSashFingerJointsYesNO = "No"
            End If

            ' Raised and flat panels never take sash fingerjoints, whatever the options said.
            ' bIsPanel also keeps panels out of several keep-branches of F, M, G and N below.
            Dim bIsPanel As Boolean = (GetInstructionValues(oPart.Instructions("Part Type")) = "Raised Panel" Or GetInstructionValues(oPart.Instructions("Part Type")) = "Flat Panel")
            If bIsPanel Then
                strSashFingerJointsYesNO = "No"
            End If
            ' The assembly's Sash Fingerjoints instruction is written only when absent. The first
            ' part handled for an assembly fixes it, and later parts, even with a different panel
            ' result, do not change it.
            If oAssembly.Instructions("Sash Fingerjoints") Is Nothing Then
                Call Me.AddNewAssembyInstruction(oAssembly, "Sash Fingerjoints", strSashFingerJointsYesNO)
            End If

            Dim bIsSpecialSashProfile As Boolean = GetInstructionValues(oPart.Instructions("Profile")) = "2026"

            ' These three are reused by every section below; each section resets them before
            ' testing.
            Dim bIsValidProcess As Boolean = False
            Dim strProcess As String = ""
            Dim strError As String


            'RLV Radius Vertical template
            strProcess = "RLV"
            ' RLV is tested first. When it is valid it deletes every other row, so later sections
            ' find nothing to act on, and any duplicate RLV rows are left for the safety net.
            bIsValidProcess = False

            ' Presence scan: the section does nothing unless at least one row carries this
            ' abbreviation. The same scan opens every section below.
            For Each dr As DataRow In oDT.Rows
                If dr("Manufacturing Process Abbreviation").ToString = strProcess Then
                    bIsValidProcess = True
                    Exit For
                End If
            Next

            If bIsValidProcess Then

                strError = ""
                ' The radius starts valid and only the parsing below can fail it. A missing radius
                ' or cut length, or a non-numeric cut length, leaves it valid.
                Dim bIsValidRadius As Boolean = True

                Dim oCutLength As MultilevelBomInstruction = oPart.Instructions("Cut Length")
                If Not oRadius Is Nothing AndAlso Not oCutLength Is Nothing AndAlso IsNumeric(oCutLength.Value) Then
                    ' Each entry pairs a radius with a length. A plain number gives a single pair
                    ' of that radius and the cut length. Otherwise the text is read as
                    ' comma-separated radius@length entries after parentheses and double quotes
                    ' are stripped. Entries without exactly one @, or with a non-numeric side, are
                    ' skipped.
                    Dim lstRadiusData As New List(Of Single())
                    If IsNumeric(oRadius.Value) Then
                        lstRadiusData.Add(New Single() {CType(oRadius.Value, Single), CType(oCutLength.Value, Single)})
                    Else
                        ' For (24@10),(0@30) the stripped text 24@10,0@30 yields the pairs {24,10}
                        ' and {0,30}.
                        For Each strAngleData In Split(Replace(Replace(Replace(CStr(oRadius.Value), "(", ""), ")", ""), """", ""), ",")
                            Dim strSingleAnglemap = Split(strAngleData, "@")
                            If strSingleAnglemap.Length = 2 AndAlso IsNumeric(strSingleAnglemap(0)) AndAlso IsNumeric(strSingleAnglemap(1)) Then
                                lstRadiusData.Add(New Single() {CType(strSingleAnglemap(0), Single), CType(strSingleAnglemap(1), Single)})
                            End If
                        Next
                    End If

                    ' Only positive radii count: at most one is allowed, and it must be larger
                    ' than 12. For {24,10},{0,30} the 0 is skipped and 24 passes. {24,10},{36,20}
                    ' fails on the second positive radius, and a plain value of 10 fails because
                    ' 10 <= 12. The length half of each pair is never tested, and an empty list
                    ' stays valid.
                    If lstRadiusData.Count > 0 Then
                        Dim intRadiiFound As Integer = 0
                        For i As Integer = 0 To lstRadiusData.Count - 1
                            If lstRadiusData(i)(0) > 0 Then
                                intRadiiFound += 1
                                If intRadiiFound > 1 Or lstRadiusData(i)(0) <= 12 Then
                                    bIsValidRadius = False
                                    Exit For
                                End If
                            End If
                        Next
                    End If
                End If


                If bIsValidRadius Then
                Else
                    strError = "Radius not valid"
                End If


                'Delete bad RLV
                If strError <> "" Then

                    ' An invalid radius removes every RLV row and records them under BOM_Excluded
                    ' MFG Process RLV. Other rows stay for the later sections.
                    For i As Integer = oDT.Rows.Count - 1 To 0 Step -1
                        If oDT.Rows(i)("Manufacturing Process Abbreviation").ToString = strProcess Then
                            If Not oDT.Rows(i)("Template ID") Is Nothing Then strError = oDT.Rows(i)("Template ID").ToString & ", " & strError
                            oDT.Rows.RemoveAt(i)
                        End If
                    Next

                    Call AddNewPartInstruction(oPart, "BOM_Excluded MFG Process " & strProcess, strError)

                Else
                    'Delete all non-RLV
                    Dim intOrigRecordCount As Integer = oDT.Rows.Count
                    ' A valid RLV wins outright: every row with another abbreviation is removed
                    ' and listed in front of this message. The Non-RLV instruction is added only
                    ' when the count shows something was removed.
                    strError = "Preferred Method Found - Using MFG Process " & strProcess

                    For i As Integer = oDT.Rows.Count - 1 To 0 Step -1
                        If oDT.Rows(i)("Manufacturing Process Abbreviation").ToString <> strProcess Then
                            If Not oDT.Rows(i)("Template ID") Is Nothing Then strError = oDT.Rows(i)("Template ID").ToString & ", " & strError
                            oDT.Rows.RemoveAt(i)
                        End If
                    Next

                    If intOrigRecordCount <> oDT.Rows.Count Then
                        Call AddNewPartInstruction(oPart, "BOM_Excluded MFG Process Non-" & strProcess, strError)
                    End If
                End If
            End If

            'RGV Radius Glulam Vertical template
            strProcess = "RGV"

            ' RGV is reached with rows present only when RLV did not already narrow the table to
            ' itself.
            bIsValidProcess = False
            For Each dr As DataRow In oDT.Rows
                If dr("Manufacturing Process Abbreviation").ToString = strProcess Then
                    bIsValidProcess = True
                    Exit For
                End If
            Next

            If bIsValidProcess Then

                ' Nothing sets strError between this reset and the test, so whenever an RGV row
                ' exists only the Else branch runs and every non-RGV row is dropped.
                strError = ""

                If strError <> "" Then

                    'delete bad RGV
                    For i As Integer = oDT.Rows.Count - 1 To 0 Step -1
                        If oDT.Rows(i)("Manufacturing Process Abbreviation").ToString = strProcess Then
                            If Not oDT.Rows(i)("Template ID") Is Nothing Then strError = oDT.Rows(i)("Template ID").ToString & ", " & strError
                            oDT.Rows.RemoveAt(i)
                        End If
                    Next

                    Call AddNewPartInstruction(oPart, "BOM_Excluded MFG Process " & strProcess, strError)

                Else
                    'Delete all non-RGV
                    Dim intOrigRecordCount As Integer = oDT.Rows.Count
                    strError = "Preferred Method Found - Using MFG Process " & strProcess

                    For i As Integer = oDT.Rows.Count - 1 To 0 Step -1
                        If oDT.Rows(i)("Manufacturing Process Abbreviation").ToString <> strProcess Then
                            If Not oDT.Rows(i)("Template ID") Is Nothing Then strError = oDT.Rows(i)("Template ID").ToString & ", " & strError
                            oDT.Rows.RemoveAt(i)
                        End If
                    Next

                    If intOrigRecordCount <> oDT.Rows.Count Then
                        Call AddNewPartInstruction(oPart, "BOM_Excluded MFG Process Non-" & strProcess, strError)
                    End If
                End If
            End If


            'RGU Radius Glulam Universal template
            strProcess = "RGU"

            bIsValidProcess = False
            For Each dr As DataRow In oDT.Rows
                If dr("Manufacturing Process Abbreviation").ToString = strProcess Then
                    bIsValidProcess = True
                    Exit For
                End If
            Next

            If bIsValidProcess Then

                ' As with RGV, strError stays empty here, so an RGU row always keeps itself and
                ' drops the rest whenever earlier sections left one.
                strError = ""

                If strError <> "" Then

                    'delete bad RGU
                    For i As Integer = oDT.Rows.Count - 1 To 0 Step -1
                        If oDT.Rows(i)("Manufacturing Process Abbreviation").ToString = strProcess Then
                            If Not oDT.Rows(i)("Template ID") Is Nothing Then strError = oDT.Rows(i)("Template ID").ToString & ", " & strError
                            oDT.Rows.RemoveAt(i)
                        End If
                    Next

                    Call AddNewPartInstruction(oPart, "BOM_Excluded MFG Process " & strProcess, strError)

                Else
                    'Delete all non-RGU
                    Dim intOrigRecordCount As Integer = oDT.Rows.Count
                    strError = "Preferred Method Found - Using MFG Process " & strProcess

                    For i As Integer = oDT.Rows.Count - 1 To 0 Step -1
                        If oDT.Rows(i)("Manufacturing Process Abbreviation").ToString <> strProcess Then
                            If Not oDT.Rows(i)("Template ID") Is Nothing Then strError = oDT.Rows(i)("Template ID").ToString & ", " & strError
                            oDT.Rows.RemoveAt(i)
                        End If
                    Next

                    If intOrigRecordCount <> oDT.Rows.Count Then
                        Call AddNewPartInstruction(oPart, "BOM_Excluded MFG Process Non-" & strProcess, strError)
                    End If
                End If
            End If

            'T template
            strProcess = "T"

            bIsValidProcess = False
            For Each dr As DataRow In oDT.Rows
                If dr("Manufacturing Process Abbreviation").ToString = strProcess Then
                    bIsValidProcess = True
                    Exit For
                End If
            Next

            ' Declared outside the If, but only the T section assigns and reads them.
            Dim strPerformance As String
            Dim strHinging As String
            Dim bIsValidHinging As Boolean
            Dim bIsSpecialProfile As Boolean

            If bIsValidProcess Then

                strError = ""

                ' T needs an Impact or Zone performance value. Zone 3 on profile 1336, 1306 or
                ' 1308 sets bIsSpecialProfile, which disqualifies the part.
                strPerformance = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Performance", "Performance", True, "")


                strHinging = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Hinging", True, "")
                bIsValidHinging = False

                bIsSpecialProfile = strPerformance.Contains("Zone 3") And (strThisProfile = "1336" Or strThisProfile = "1306" Or strThisProfile = "1308")

                ' T is kept when performance is Impact or Zone and none of these hold: hinging S
                ' on Heritage Series or Classic Series, a stile on the Sash - Top assembly, the
                ' same hard species (Oak, White Oak, Sapele, Maple) inside and out, or the special
                ' profile. Example: Impact Zone 3 on profile 1306 fails here, so T survives only
                ' as the Sash - Left sill on profile 1070 without matching hard species.
                If (strPerformance.Contains("Impact") Or strPerformance.Contains("Zone")) And _
                    Not (strHinging = "S" And (oWindow.SeriesName = "Heritage Series" Or oWindow.SeriesName = "Classic Series")) And _
                    Not (oAssembly.Name = "Sash - Top" And GetInstructionValues(oPart.Instructions("Part Type")) = "Stile") And _
                    Not ((strInteriorSpecies = "Oak" Or strInteriorSpecies = "White Oak" Or strInteriorSpecies = "Sapele" Or strInteriorSpecies = "Maple") And strInteriorSpecies = strExteriorSpecies) And _
                    Not bIsSpecialProfile _
                    Then

                    'none of the above conditions are true.  good to perform Bullnose template

                ElseIf oAssembly.Name = "Sash - Left" And GetInstructionValues(oPart.Instructions("Profile")) = "1070" And GetInstructionValues(oPart.Instructions("Part Orientation")) = "Sill" And _
                    Not ((strInteriorSpecies = "Oak" Or strInteriorSpecies = "White Oak" Or strInteriorSpecies = "Sapele" Or strInteriorSpecies = "Maple") And strInteriorSpecies = strExteriorSpecies) _
                    Then

                    'left sash sill on profile 1070 still gets the Bullnose template

                Else
                    'One of the above conditions are true.  Do not perform Bullnose template
                    strError = "Not Impact, Not special sash profile already a hard species"

                End If


                ' A failed T removes only T rows. A passing T removes every other row, the same
                ' keep-or-drop pattern as the radius sections.
                If strError <> "" Then
                    For i As Integer = oDT.Rows.Count - 1 To 0 Step -1
                        If oDT.Rows(i)("Manufacturing Process Abbreviation").ToString = strProcess Then
                            If Not oDT.Rows(i)("Template ID") Is Nothing Then strError = oDT.Rows(i)("Template ID").ToString & ", " & strError
                            oDT.Rows.RemoveAt(i)
                        End If
                    Next

                    Call AddNewPartInstruction(oPart, "BOM_Excluded MFG Process " & strProcess, strError)


                Else
                    'Delete all non-T
                    Dim intOrigRecordCount As Integer = oDT.Rows.Count
                    strError = "Preferred Method Found - Using MFG Process " & strProcess

                    For i As Integer = oDT.Rows.Count - 1 To 0 Step -1
                        If oDT.Rows(i)("Manufacturing Process Abbreviation").ToString <> strProcess Then
                            If Not oDT.Rows(i)("Template ID") Is Nothing Then
                                strError = oDT.Rows(i)("Template ID").ToString & ", " & strError
                            End If

                            oDT.Rows.RemoveAt(i)

                        End If
                    Next

                    If intOrigRecordCount <> oDT.Rows.Count Then
                        Call AddNewPartInstruction(oPart, "BOM_Excluded MFG Process Non-" & strProcess, strError)
                    End If
                End If

            End If

            'VGF template
            strProcess = "VGF"

            bIsValidProcess = False
            For Each dr As DataRow In oDT.Rows
                If dr("Manufacturing Process Abbreviation").ToString = strProcess Then
                    bIsValidProcess = True
                    Exit For
                End If
            Next

            If bIsValidProcess Then

                ' VGF depends only on the interior species being exactly Vertical Grain Fir; the
                ' exterior species is not consulted.
                strError = ""

                'if frame vertfir exterior or interior?
                If strInteriorSpecies = "Vertical Grain Fir" Then

                Else
                    strError = "Not Vertical Grain Fir"
                End If

                ' Failure drops only VGF rows. Success drops every other row, as with T.
                If strError <> "" Then

                    'delete all vgf
                    For i As Integer = oDT.Rows.Count - 1 To 0 Step -1
                        If oDT.Rows(i)("Manufacturing Process Abbreviation").ToString = strProcess Then
                            If Not oDT.Rows(i)("Template ID") Is Nothing Then strError = oDT.Rows(i)("Template ID").ToString & ", " & strError
                            oDT.Rows.RemoveAt(i)
                        End If
                    Next

                    Call AddNewPartInstruction(oPart, "BOM_Excluded MFG Process " & strProcess, strError)

                Else
                    'Delete all non-VGF
                    Dim intOrigRecordCount As Integer = oDT.Rows.Count
                    strError = "Preferred Method Found - Using MFG Process " & strProcess

                    For i As Integer = oDT.Rows.Count - 1 To 0 Step -1
                        If oDT.Rows(i)("Manufacturing Process Abbreviation").ToString <> strProcess Then
                            If Not oDT.Rows(i)("Template ID") Is Nothing Then strError = oDT.Rows(i)("Template ID").ToString & ", " & strError
                            oDT.Rows.RemoveAt(i)
                        End If
                    Next

                    If intOrigRecordCount <> oDT.Rows.Count Then
                        Call AddNewPartInstruction(oPart, "BOM_Excluded MFG Process Non-" & strProcess, strError)
                    End If
                End If
            End If

            'F template
            strProcess = "F"

            bIsValidProcess = False
            For Each dr As DataRow In oDT.Rows
                If dr("Manufacturing Process Abbreviation").ToString = strProcess Then
                    bIsValidProcess = True
                    Exit For
                End If
            Next

            If bIsValidProcess Then

                ' F never removes other rows. It keeps its own rows when any branch of the chain
                ' below matches. Otherwise it records FSC, Solid Interior/Pine Exterior or
                ' Non-Fingerjoint and removes them.
                strError = ""

                'when plug is defaulted (Interior AKA Color is same as Exterior) plug should only go on the outside
                If Not strSpeciesFinishfscDDL.contains("FSC") Then
                    ' bHasGDP records whether an N row is still present; only the first
                    ' keep-branch below reads it.
                    Dim bHasGDP As Boolean = False
                    For Each dr As DataRow In oDT.Rows
                        If dr("Manufacturing Process Abbreviation").ToString = "N" Then
                            bHasGDP = True
                            Exit For
                        End If
                    Next

                    ' Each empty branch keeps F. The first needs an N row, frame fingerjoints
                    ' neither No nor blank, a species that is not Pine-based or treated as Pine, a
                    ' non-panel part, and not a non-Pine interior over a Pine exterior. Example:
                    ' frame Yes on the Frame assembly, Oak inside and out, not a panel: without an
                    ' N row the first branch fails but the second matches.
                    If bHasGDP AndAlso (strFrameFingerJointsYesNO <> "No" And strFrameFingerJointsYesNO <> "") AndAlso Not (strSpecies.Contains("Pine") Or strSpecies = "" Or _
                            GetInstructionValues(oPart.Instructions("Treat as Pine for Fingerjoints")) = "Yes") And bIsPanel = False And Not (strInteriorSpecies <> "Pine" And strExteriorSpecies = "Pine" And strExteriorSpecies <> "") Then


                    ElseIf strFrameFingerJointsYesNO <> "No" And strFrameFingerJointsYesNO <> "" And (oAssembly.Name = "Frame" Or oAssembly.Name.Contains("Mull")) And bIsPanel = False AndAlso Not (strInteriorSpecies <> "Pine" And strExteriorSpecies = "Pine" And strExteriorSpecies <> "") Then

                    ElseIf strExtCasingFingerJointsYesNo <> "No" And strExtCasingFingerJointsYesNo <> "" And oAssembly.Name = "Exterior Casing/Accessories" And bIsPanel = False Then

                    ElseIf (strFrameFingerJointsYesNO = "" And (oWindow.SeriesName = "VistaLuxe Collection" AndAlso Not CSSharedFunctions.CC_IsComplementaryProducts(oWindow)) And strExteriorSpecies = "Pine") And bIsPanel = False Then

                    ElseIf strFingerjointStandardSpecify = "Standard Fingerjoints" And Not bIsPanel And Not (strInteriorSpecies <> "Pine" And strExteriorSpecies = "Pine" And strExteriorSpecies <> "") Then

                    ElseIf strFingerjointStandardSpecify = "Standard Fingerjoints" And Not bIsPanel And ((strInteriorSpecies = "-" Or strInteriorSpecies = "") And strExteriorSpecies = "Pine") Then

                    ElseIf (GetInstructionValues(oPart.Instructions("Profile")) = "4179" Or GetInstructionValues(oPart.Instructions("Profile")) = "4180") AndAlso GetInstructionValues(oPart.Instructions("Interior Species")) = "Pine" AndAlso bIsPanel = False Then
                        'profile 4179 & 4180 will not be N for GDP
                    ElseIf strFingerjoints = "Standard Fingerjoints" AndAlso bIsPanel = False Then

                    ElseIf (strThisProfile = "2584" Or strThisProfile = "2580" Or strThisProfile = "2581") And (strFrameFingerJointsYesNO = "Standard Fingerjoints" Or strFrameFingerJointsYesNO = "Yes") Then 'See case 52636 - '2580'|'2581'|'2584'

                    ElseIf Not strInteriorSpecies = "Pine" And strExteriorSpecies = "Pine" And strExteriorSpecies <> "" Then
                        'there is a solid piece exterior and the current piece is pine (or solid pine)
                        strError = "Solid Interior/Pine Exterior"
                    Else
                        ' Reached when nothing above matched and the part is not a non-Pine
                        ' interior over a Pine exterior, since that pairing gets the Solid
                        ' Interior/Pine Exterior reason instead.
                        strError = "Non-Fingerjoint"
                    End If
                Else
                    ' Any answer containing FSC removes F regardless of species or fingerjoints.
                    strError = "FSC"
                End If



                If strError <> "" Then
                    For i As Integer = oDT.Rows.Count - 1 To 0 Step -1
                        If oDT.Rows(i)("Manufacturing Process Abbreviation").ToString = strProcess Then
                            If Not oDT.Rows(i)("Template ID") Is Nothing Then strError = oDT.Rows(i)("Template ID").ToString & ", " & strError
                            oDT.Rows.RemoveAt(i)
                        End If
                    Next

                    Call AddNewPartInstruction(oPart, "BOM_Excluded MFG Process " & strProcess, strError)
                End If


            End If

            'M Manufacturing process
            strProcess = "M"

            bIsValidProcess = False
            For Each dr As DataRow In oDT.Rows
                If dr("Manufacturing Process Abbreviation").ToString = strProcess Then
                    bIsValidProcess = True
                    Exit For
                End If
            Next

            If bIsValidProcess Then

                ' M, like F, only ever removes its own rows.
                strError = ""

                ' The frame test reads strFrameFingerJointsYesNO, the effective frame value
                ' after the option and per-jamb overrides. M needs different species inside
                ' and out, fingerjoints, and a part that is not a panel.
                If strExteriorSpecies <> strInteriorSpecies And _
                    (strFingerjointStandardSpecify = "Standard Fingerjoints Exterior" Or (bIsSash And strSashFingerJointsYesNO = "Yes") Or (bIsFrame And (strFrameFingerJointsYesNO = "Yes" Or strFingerjointStandardSpecify = "Standard Fingerjoints"))) _
                    And Not bIsPanel Then 'must have fingerjoints

                    'mfg process applies
                Else
                    ' The reason starts as N/A and is then narrowed, with equal species checked
                    ' before No frame fingerjoints. Example: Pine inside and out gives Same
                    ' Species Interior/Exterior even when frame fingerjoints are No.
                    strError = "N/A"

                    'if it has to be GDP?
                    If strExteriorSpecies = strInteriorSpecies Then
                        strError = "Same Species Interior/Exterior"
                    ElseIf strFrameFingerJointsYesNO = "No" Then
                        strError = "Non-Fingerjoint"
                    End If
                End If

                'delete any M's from BOM merge datatable

                If strError <> "" Then
                    For i As Integer = oDT.Rows.Count - 1 To 0 Step -1
                        If oDT.Rows(i)("Manufacturing Process Abbreviation").ToString = strProcess Then
                            If Not oDT.Rows(i)("Template ID") Is Nothing Then strError = oDT.Rows(i)("Template ID").ToString & ", " & strError
                            oDT.Rows.RemoveAt(i)
                        End If
                    Next

                    Call AddNewPartInstruction(oPart, "BOM_Excluded MFG Process " & strProcess, strError)
                End If

            End If

            'R Manufacturing process
            strProcess = "R"

            bIsValidProcess = False
            For Each dr As DataRow In oDT.Rows
                If dr("Manufacturing Process Abbreviation").ToString = strProcess Then
                    bIsValidProcess = True
                    Exit For
                End If
            Next

            If bIsValidProcess Then

                strError = ""

                ' bHasM sees the table after the M section, so an M row that passed its own test
                ' suppresses R here. This is why M must run before R.
                Dim bHasM As Boolean = False
                For Each dr As DataRow In oDT.Rows
                    If dr("Manufacturing Process Abbreviation").ToString = "M" Then
                        bHasM = True
                        Exit For
                    End If
                Next

                'mfg process applies
                If strExteriorSpecies = "Pine" And strExteriorFinish <> "Unfinished" And strExteriorFinish <> "" And (strInteriorSpecies = "Mahogany (African)" Or strInteriorSpecies = "Oak" Or strInteriorSpecies = "White Oak") Then
                ElseIf strInteriorSpecies <> strExteriorSpecies AndAlso strExteriorSpecies <> "-" AndAlso bHasM = False Then
                Else
                    ' Example: a Pine exterior marked Unfinished over an Oak interior with an M
                    ' row present fails the first test on finish and the second on bHasM. The
                    ' Pine-exterior reason is picked over the M reason because it is checked
                    ' first. Without the M row, the same part passes the second test and keeps R.
                    strError = "N/A"
                    If strExteriorSpecies = "Pine" And (strExteriorFinish = "Unfinished" Or strExteriorFinish = "") And (strInteriorSpecies = "Mahogany (African)" Or strInteriorSpecies = "Oak" Or strInteriorSpecies = "White Oak") Then
                        strError = "Pine Exterior > Hard species Interior > No Exterior Finish"
                    ElseIf bHasM = True Then
                        strError = "Used (M) MFG Process instead"
                    End If

                End If

                If strError <> "" Then
                    For i As Integer = oDT.Rows.Count - 1 To 0 Step -1
                        If oDT.Rows(i)("Manufacturing Process Abbreviation").ToString = strProcess Then
                            If Not oDT.Rows(i)("Template ID") Is Nothing Then strError = oDT.Rows(i)("Template ID").ToString & ", " & strError
                            oDT.Rows.RemoveAt(i)
                        End If
                    Next

                    Call AddNewPartInstruction(oPart, "BOM_Excluded MFG Process " & strProcess, strError)
                End If

            End If

            'G GDP2 Manufacturing process
            strProcess = "G"

            bIsValidProcess = False
            For Each dr As DataRow In oDT.Rows
                If dr("Manufacturing Process Abbreviation").ToString = strProcess Then
                    bIsValidProcess = True
                    Exit For
                End If
            Next

            If bIsValidProcess Then

                Dim bIsValidSpecies As Boolean = False

                ' Looks up the templates this profile would get in Pine on both sides at the
                ' part's cut length. Part Length and the full Manufacturing Process name, written
                ' in parentheses, are read from the result.
                Dim dt As DataTable = CSSharedFunctions.BOM_GetFinishedPart(Me.LibraryObject, strThisProfile, "Pine", "Pine", CDbl(GetInstructionValues_Numeric(oPart.Instructions("Cut Length"))), New List(Of String))

                Dim bIsLengthValid As Boolean = False
                Dim dblLongestG As Single = 0
                Dim dblLargestMaterialValidforGDP As Single = 0
                ' The loop runs backward without stopping, so dblLongestG ends as the Part Length
                ' of the lowest-index (G) row, or 0 if there is none.
                For i = dt.Rows.Count - 1 To 0 Step -1
                    If dt.Rows(i)("Manufacturing Process") = "(G)" Then
                        dblLongestG = CSng(dt.Rows(i)("Part Length"))
                    End If
                Next
                ' Then, again from the end, the first (N) row shorter than that G length is taken.
                ' Example: rows G 96, N 48, N 72 in that order give dblLongestG 96 and
                ' dblLargestMaterialValidforGDP 72. With no (G) row, dblLongestG is 0, so an (N)
                ' row is taken only if its length is below 0.
                For i = dt.Rows.Count - 1 To 0 Step -1
                    If dt.Rows(i)("Manufacturing Process") = "(N)" AndAlso dt.Rows(i)("Part Length") < dblLongestG Then
                        dblLargestMaterialValidforGDP = CSng(dt.Rows(i)("Part Length"))
                        Exit For
                    End If
                Next


                ' A cut length at or under that N length counts as valid. With 72 from the
                ' example, a cut length of 60 is valid and 80 is not. The last two keep-branches
                ' below require it to be not valid.
                If GetInstructionValues_Numeric(oPart.Instructions("Cut Length")) <= dblLargestMaterialValidforGDP Then
                    bIsLengthValid = True
                End If

                strError = ""

                ' G is kept by any empty branch. And binds tighter than Or, so the second test
                ' reads (exception part and sash not No) or (frame not No and a jamb part). The
                ' last test reads (sash with sash Yes) or (frame with frame Yes).
                If (BoolNoFingerjointsException And strInteriorSpecies = "Pine") And strSashFingerJointsYesNO <> "No" And bIsPanel = False Then
                    'mfg process applies
                ElseIf (strExteriorSpecies = strInteriorSpecies Or strExteriorSpecies = "-") And (BoolNoFingerjointsException And strSashFingerJointsYesNO <> "No" Or strFrameFingerJointsYesNO <> "No" And strPartType.Contains("Jamb")) And bIsPanel = False Then
                    'mfg process applies
                ElseIf strPartType.Contains("Jamb") And strFingerjointStandardSpecify = "Entire Unit No Fingerjoints (visible parts)" And (strExteriorSpecies = strInteriorSpecies Or strExteriorSpecies = "-") And bIsPanel = False Then
                    'mfg process applies
                ElseIf (strExteriorSpecies = strInteriorSpecies Or strExteriorSpecies = "-") And strSashFingerJointsYesNO = "Yes" And bIsLengthValid = False And bIsPanel = False Then
                    'mfg process applies
                ElseIf ((bIsSash And strSashFingerJointsYesNO = "Yes" Or bIsFrame And strFrameFingerJointsYesNO = "Yes") And (strInteriorSpecies = strExteriorSpecies Or strExteriorSpecies = "-")) And bIsLengthValid = False And bIsPanel = False Then
                    'mfg process applies
                Else
                    ' Only a stile-exception part in interior Pine with sash fingerjoints off gets
                    ' a specific reason; every other failure is recorded as N/A.
                    strError = "N/A"

                    If BoolNoFingerjointsException And strInteriorSpecies = "Pine" And strSashFingerJointsYesNO = "No" Then
                        strError = "Non-Fingerjoint Exterior"
                    End If

                End If

                If strError <> "" Then
                    For i As Integer = oDT.Rows.Count - 1 To 0 Step -1
                        If oDT.Rows(i)("Manufacturing Process Abbreviation").ToString = strProcess Then
                            If Not oDT.Rows(i)("Template ID") Is Nothing Then strError = oDT.Rows(i)("Template ID").ToString & ", " & strError
                            oDT.Rows.RemoveAt(i)
                        End If
                    Next

                    Call AddNewPartInstruction(oPart, "BOM_Excluded MFG Process " & strProcess, strError)
                End If

            End If


            'SG Manufacturing process
            strProcess = "SG"

            bIsValidProcess = False
            For Each dr As DataRow In oDT.Rows
                If dr("Manufacturing Process Abbreviation").ToString = strProcess Then
                    bIsValidProcess = True
                    Exit For
                End If
            Next

            If bIsValidProcess Then

                strError = ""


                ' SG needs matching species (or an exterior of -) and no fingerjoints on the
                ' part's side: a sash whose sash flag is No or blank, or a frame whose raw
                ' Fingerjoint Frame answer is No or blank. Example: a Frame assembly, Pine inside
                ' and out, Fingerjoint Frame blank: SG is kept even if Frame Fingerjoints said
                ' Yes.
                If (strInteriorSpecies = strExteriorSpecies Or strExteriorSpecies = "-") And (bIsSash And (strSashFingerJointsYesNO = "No" Or strSashFingerJointsYesNO = "") Or bIsFrame And (strFingerJointFrameYesNo = "No" Or strFingerJointFrameYesNo = "")) Then
                    'mfg process applies
                Else
                    ' Mixed species is reported first. Otherwise a side whose flag is not No gives
                    ' Fingerjoint Exterior, and anything else stays N/A.
                    strError = "N/A"
                    If strInteriorSpecies <> strExteriorSpecies AndAlso strExteriorSpecies <> "-" Then
                        strError = "Mixed Species"
                    ElseIf bIsSash And strSashFingerJointsYesNO <> "No" Or bIsFrame And strFingerJointFrameYesNo <> "No" Then
                        strError = "Fingerjoint Exterior"
                    End If

                End If

                If strError <> "" Then
                    For i As Integer = oDT.Rows.Count - 1 To 0 Step -1
                        If oDT.Rows(i)("Manufacturing Process Abbreviation").ToString = strProcess Then
                            If Not oDT.Rows(i)("Template ID") Is Nothing Then strError = oDT.Rows(i)("Template ID").ToString & ", " & strError
                            oDT.Rows.RemoveAt(i)
                        End If
                    Next

                    Call AddNewPartInstruction(oPart, "BOM_Excluded MFG Process " & strProcess, strError)
                End If

            End If

            'N Manufacturing process
            strProcess = "N"

            bIsValidProcess = False
            For Each dr As DataRow In oDT.Rows
                If dr("Manufacturing Process Abbreviation").ToString = strProcess Then
                    bIsValidProcess = True
                    Exit For
                End If
            Next

            If bIsValidProcess Then

                strError = ""

                ' bIsVisible is true when an F row survived the F section; bHasChoice is true when
                ' any row other than N remains.
                Dim bIsVisible As Boolean = False
                Dim bHasChoice As Boolean = False

                For Each dr As DataRow In oDT.Rows
                    If dr("Manufacturing Process Abbreviation").ToString = "F" Then
                        bIsVisible = True
                    End If
                    If dr("Manufacturing Process Abbreviation").ToString <> "N" Then
                        bHasChoice = True
                    End If
                Next

                ' N is removed only when this first test fails, an F row is present, the part type
                ' contains Mull Cover Exterior, the exterior is Pine and another row exists. Every
                ' other case keeps N.
                If BoolNoFingerjointsException And (strExteriorSpecies = strInteriorSpecies Or strExteriorSpecies = "-") And strSashFingerJointsYesNO = "No" Then
                    'mfg process applies
                ElseIf bIsVisible AndAlso Not strPartType.Contains("Mull Cover Exterior") AndAlso (Not strFrameFingerJointsYesNO = "No" And Not strFrameFingerJointsYesNO = "") AndAlso Not (strSpecies.Contains("Pine") Or strSpecies = "" Or GetInstructionValues(oPart.Instructions("Treat as Pine for Fingerjoints")) = "Yes") And strThisProfile <> "2584" And strThisProfile <> "4179" And strThisProfile <> "4180" Then

                ElseIf bIsVisible Then
                    If strPartType.Contains("Mull Cover Exterior") Then
                        'Special case for Mull Cover Exterior
                        If strExteriorSpecies = "Pine" AndAlso bHasChoice Then
                            strError = "Fingerjoint"
                        End If
                    End If

                End If

                If strError <> "" Then
                    For i As Integer = oDT.Rows.Count - 1 To 0 Step -1
                        If oDT.Rows(i)("Manufacturing Process Abbreviation").ToString = strProcess Then
                            If Not oDT.Rows(i)("Template ID") Is Nothing Then strError = oDT.Rows(i)("Template ID").ToString & ", " & strError
                            oDT.Rows.RemoveAt(i)
                        End If
                    Next

                    Call AddNewPartInstruction(oPart, "BOM_Excluded MFG Process " & strProcess, strError)
                End If

            End If

            'Safety Net
            If oDT.Rows.Count > 1 Then
                ' Anything still ambiguous is settled by keeping row 0, the earliest remaining row
                ' in table order. Example: with T1, T2, T3 left, the loop removes T3 and then T2
                ' and records "T2, T3, Safety Net, Multiple Valid Records, Removing Extras".
                strError = "Safety Net, Multiple Valid Records, Removing Extras"

                For i As Integer = oDT.Rows.Count - 1 To 0 Step -1
                    ' Index 0 is never removed, so walking backward leaves exactly one row.
                    If i <> 0 Then
                        If Not oDT.Rows(i)("Template ID") Is Nothing Then strError = oDT.Rows(i)("Template ID").ToString & ", " & strError
                        oDT.Rows.RemoveAt(i)
                    End If
                Next

                Call AddNewPartInstruction(oPart, "BOM_Excluded MFG Process MISC", strError)
            End If

        End If

    End Sub
End Class
