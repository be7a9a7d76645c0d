' Builds manufacturing instructions on bill-of-materials parts for a sliding door saw parts list
' and for weep slot schedules, as part of BillOfMaterials_Routings_AssemblyInstructions. The 1307M
' routine labels each frame, sash or panel part with a saw-list location and, for jamb parts, adds
' three CNC notch positions derived from the window height. The 1118M routine picks out qualifying
' frame sills and horizontal T mull posts, tags them with their schedule and hands them to one of
' two weep-hole helpers. Those helpers work out weep positions from window or mull geometry, sort
' them and write them, with a list of tool numbers, as pipe-separated instruction strings on the
' part. The part must already carry its Part Type, Cut Length and unit or mull instructions.
Imports TormeVex
Imports WeltaRia

Partial Public Class BillOfMaterials_Routings_AssemblyInstructions
    Inherits VSAPKLibrary

#Region " 1307M - Sliding Door Saw Parts List "

    ''' <summary>
    ''' Labels the part for the 1307M saw list by where it sits, then adds CNC notch positions for
    ''' frame jambs. Assembly name and part description are matched by substring, and the head/sill
    ''' test runs first, so a description holding both "Head" and "Left" is labelled as head.
    ''' </summary>
    Private Sub Add_1307M_SlidingDoorSawPartsList(ByVal oWindow As AWindow, ByVal oAssembly As MultilevelBom, ByVal oPart As MultilevelBomPart)

        Dim sPartLocation As String = ""
        Dim sProduct As String = CSSharedFunctions.CustomString("ReturnWindowProductName", Nothing, oWindow)
        If oAssembly.Name = "Frame" Then
            ' The door sill answer is read from the window's ParentWrapping, not from the window
            ' itself, and decides whether sills share the head's label.
            Dim sSillType As String = GetQuestionCurrentBackEndValue(oWindow.ParentWrapping, "Casing-Jambs-Trim", "Door Sill")
            sPartLocation = " Frame"
            If oPart.Description.Contains("Head") Or oPart.Description.Contains("Sill") Then
                ' Location strings carry a leading space; with any sill other than the thermally
                ' broken aluminum one, head and sill pieces share " Head/Sill".
                If sSillType <> "Thermally Broken Aluminum Sill" Then sPartLocation = " Head/Sill" Else sPartLocation = " Head"
            ElseIf oPart.Description.Contains("Left") Or oPart.Description.Contains("Right") Then
                sPartLocation = " Jambs"
            End If
            ' Runs after the label is chosen and overrides it, so a sill part with the aluminum
            ' sill gets an empty location.
            If oPart.Description.Contains("Sill") And sSillType = "Thermally Broken Aluminum Sill" Then sPartLocation = ""
        ElseIf oAssembly.Name.Contains("Sash") Or oAssembly.Name.Contains("Panel") Then
            ' For sash or panel assemblies only rails and stiles are labelled; any other part
            ' keeps an empty location.
            If oPart.Description.Contains("Rail") Then
                sPartLocation = " Rails"
            ElseIf oPart.Description.Contains("Stile") Then
                sPartLocation = " Stiles"
            End If
        End If
        ' The instruction is added for every part passed in, including parts in other assemblies
        ' or with no matching keyword, which get an empty location.
        Dim oInstruct_Assy_PartLocation As New MultilevelBomInstruction("1307M - Sliding Door Saw Parts List", sPartLocation)
        oPart.Instructions.Add(oInstruct_Assy_PartLocation)

        'Add cut lengths for Left and Right Jambs
        If oAssembly.Name = "Frame" Then
            If oPart.Description.Contains("Left") Or oPart.Description.Contains("Right") Then
                ' Height is taken as inches and multiplied by 25.4 below, so the notch positions
                ' come out in millimetres.
                Dim dJambLength As Single = oWindow.Height

                Dim sNotchLocationLower As Single
                Dim sNotchLocationMiddle As Single
                Dim sNotchLocationUpper As Single

                ' Each notch has its own fixed offset from the converted height: a height of 80
                ' gives 2032, so the notches land at 1976.398, 2003.8 and 2029.002 before
                ' rounding.
                sNotchLocationLower = CSng(dJambLength * 25.4 - 55.602)
                sNotchLocationMiddle = CSng(dJambLength * 25.4 - 28.2)
                sNotchLocationUpper = CSng(dJambLength * 25.4 - 2.998)

                ' Each position is snapped to the nearest multiple of 0.015 with
                ' MathHelpers.Round, then stored as text on its own named instruction.
                sNotchLocationLower = CSng(SharedLibrary.MathHelpers.Round(sNotchLocationLower, 0.015, GeneralMath.RoundDirection.Nearest))
                sNotchLocationMiddle = CSng(SharedLibrary.MathHelpers.Round(sNotchLocationMiddle, 0.015, GeneralMath.RoundDirection.Nearest))
                sNotchLocationUpper = CSng(SharedLibrary.MathHelpers.Round(sNotchLocationUpper, 0.015, GeneralMath.RoundDirection.Nearest))

                Dim oNotchLocationLower As New MultilevelBomInstruction("CNC Lower Notch Location ", CStr(sNotchLocationLower))
                oPart.Instructions.Add(oNotchLocationLower)
                Dim oNotchLocationMiddle As New MultilevelBomInstruction("CNC Middle Notch Location ", CStr(sNotchLocationMiddle))
                oPart.Instructions.Add(oNotchLocationMiddle)
                Dim oNotchLocationUpper As New MultilevelBomInstruction("CNC Upper Notch Location ", CStr(sNotchLocationUpper))
                oPart.Instructions.Add(oNotchLocationUpper)
            End If
        End If
    End Sub

#End Region

#Region " 1118M - Frame Weep Slot Schedule "

    ''' <summary>
    ''' Decides whether a frame or mull-post part gets a weep slot schedule and, if so, adds the
    ''' schedule instruction, the weep locations and an image name. Two cases qualify: a frame part
    ''' whose description contains "Sill" and whose Part Type contains "Jamb", with a door sill
    ''' other than thermally broken aluminum; and a mull post whose orientation is "Horizontal" and
    ''' whose Part Type contains "T Mull Post".
    ''' </summary>
    Private Sub Add_1118M_FrameWeepSlotSchedule(ByVal oWindow As AWindow, ByVal oAssembly As MultilevelBom, ByVal oPart As MultilevelBomPart)

        Dim bRule As Boolean = False

        Dim sPartOrientation As String = ""
        Dim sPartType As String = ""
        Dim bIsClient As Boolean = CC_IsUserOnDevServer(oWindow)

        Dim sUnit_Model As String
        Dim sImage As String = ""
        Dim sImage_1152 As String = ""


        If oAssembly.Name = "Frame" Then
            sPartType = GetInstructionValues(oPart.Instructions("Part Type"))
            If oPart.Description.Contains("Sill") And sPartType.Contains("Jamb") Then
                Dim sSillType As String = GetQuestionCurrentBackEndValue(oWindow.ParentWrapping, "Casing-Jambs-Trim", "Door Sill")
                If sSillType <> "Thermally Broken Aluminum Sill" Then bRule = True
                If bRule = True Then
                    ' The schedule instruction's value is the part's Profile instruction value.
                    Dim oInstruct_Assy_ProfileLength As New MultilevelBomInstruction("1118M - Frame Weep Slot Schedule", GetInstructionValues(oPart.Instructions("Profile")))
                    oPart.Instructions.Add(oInstruct_Assy_ProfileLength)
                    AddWeepHoleLocations4500Frame(oWindow, oPart)


                    ' Model and hinging are read from the window itself, unlike the door sill
                    ' answer above; only Vinyl Extrusion parts of a North American or European
                    ' model get an image, and any other model leaves sImage empty.
                    sUnit_Model = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Model")
                    Dim sHinging As String = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Hinging")

                    If GetInstructionValues(oPart.Instructions("Part Class")) = "Vinyl Extrusion" Then
                        If sUnit_Model.Contains("North American") Then
                            If sHinging = "Outswing" Then sImage = "North American Frame Outswing.jpg" Else sImage = "North American Frame.jpg"
                        ElseIf sUnit_Model.Contains("European") Then
                            If sHinging = "Outswing" Then sImage = "EURO Frame Outswing.jpg" Else sImage = "EURO Frame.jpg"
                        End If
                    End If
                End If
            End If
        ElseIf oAssembly.Name.Contains("Mull Post") Then
            sPartType = GetInstructionValues(oPart.Instructions("Part Type"))
            sPartOrientation = GetInstructionValues(oPart.Instructions("Part Orientation"))
            If sPartOrientation = "Horizontal" And sPartType.Contains("T Mull Post") Then bRule = True

            If bRule = True Then
                ' Horizontal T mull posts go to the mull helper and are tagged for the 1152M
                ' schedule rather than 1118M.
                AddWeepHoleLocations4500HorizontalMullPost(oWindow, oPart)

                If sPartType.Contains("T Mull Post") Then
                    Dim oInstruct_Assy_TMoveProfileLength As New MultilevelBomInstruction("1152M - Teutonic Mull Post Weep Slot Schedule", "T Mull Post")
                    oPart.Instructions.Add(oInstruct_Assy_TMoveProfileLength)
                    sImage_1152 = "T86 TMull Frame.jpg"
                End If
            End If
        End If

        ' Each image instruction is added only when its branch chose a file name; sImage is set
        ' only in the frame branch and sImage_1152 only in the mull branch.
        If sImage <> "" Then
            Dim oInstruct_Assy_Image As New MultilevelBomInstruction("1118M Image", sImage)
            oPart.Instructions.Add(oInstruct_Assy_Image)
        End If

        If sImage_1152 <> "" Then
            Dim oInstruct_Assy_Image_1152 As New MultilevelBomInstruction("1152M Image", sImage_1152)
            oPart.Instructions.Add(oInstruct_Assy_Image_1152)
        End If
    End Sub

    ''' <summary>
    ''' Computes weep hole positions along a frame sill and a tool number list, and writes both to
    ''' the part as " | " separated strings. The outer loops walk every sub-BOM of the window's
    ''' multilevel BOM, but the test inside depends only on oPart, so the calculation runs once for
    ''' each sub-BOM named "Frame"; the lists and strings are declared outside the loops and are not
    ''' reset between runs.
    ''' </summary>
    Private Sub AddWeepHoleLocations4500Frame(ByVal oWindow As AWindow, ByVal oPart As MultilevelBomPart)
        Dim sPartType As String = ""

        Dim sWeepHoleLocations4500 As String = ""
        Dim sWeepHoleToolNumbers4500 As String = ""

        Dim sCutLength As String = ""
        Dim lWeepHoleLocations4500Frame As New List(Of Single)
        Dim lPushingWeepToolNumbers As New List(Of String)


        Dim oNewLine As MultilevelBom
        Dim oSMG As MullHelpers.SubMullGroup
        Dim lWindows As WindowList
        Dim lParts As List(Of String)
        Dim oWindowRefined As AWindow


        Dim sProduct As String = ""
        Dim sProductCheck As String = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Model")
        Dim sOpp_Check As String = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Operation")


        For Each oNewLine In oWindow.MultiLevelBOM
            For Each oNewMub As MultilevelBom In oNewLine
                If oNewMub.Name = "Frame" Then
                    sPartType = GetInstructionValues(oPart.Instructions("Part Type"))
                    If oPart.Description.Contains("Sill") And sPartType.Contains("Jamb") Then

                        '*******************************Frame Only*****************************************************************************
                        sCutLength = CStr(GetInstructionValues_Numeric(oPart.Instructions("Cut Length")))
                        sPartType = GetInstructionValues(oPart.Instructions("Part Type"))

                        'Hinging Indication**************************************************
                        sProduct = "#1 & #2"
                        If sProductCheck = "European No Fin (2 3/8"") (60mm)" And sOpp_Check = "Outswing" Then
                            sProduct = "#3"
                        End If
                        If sProductCheck = "North American No Fin (3 1/4"") (82.5mm)" And sOpp_Check = "Outswing" Then
                            sProduct = "#2 & #3"
                        End If
                        'Weep Hole Locations on the Frame**************************************************
                        If sProductCheck.Contains("North American") Then
                            ' The sub-mull group supplies the windows; only those whose
                            ' VisualIndicator appears in the part's Part For Units list (split on
                            ' ", ") are kept, in the group's order, and positions are measured
                            ' from the first kept window's StartX.
                            oSMG = MullHelpers.GetSMGFromWindow(oWindow)
                            lWeepHoleLocations4500Frame.Add(5) 'location fram corner  
                            lPushingWeepToolNumbers.Add(sProduct)

                            lParts = New List(Of String)
                            For Each sPartNumber As String In Split(GetInstructionValues(oPart.Instructions("Part For Units")), ", ")
                                lParts.Add(sPartNumber)
                            Next
                            lWindows = New WindowList
                            'Capture the windows that the mull is located on. 
                            For Each oWindowRefined In oSMG.WIDs
                                If lParts.Contains(oWindowRefined.VisualIndicator) Then
                                    lWindows.Add(oWindowRefined)
                                End If
                            Next
                            ' Each kept window except the first gets a hole 4 after its start and
                            ' each except the last a hole 8 before its end, so every joint between
                            ' two windows gets a pair. For windows spanning 0 to 36 and 36 to 72
                            ' with a cut length of 72, the holes are 5, 28, 40 and 67. With one
                            ' window, or none, only the two end holes remain.
                            For Each oWindowRefined In lWindows
                                If oWindowRefined IsNot lWindows(0) Then
                                    'Along the top
                                    lWeepHoleLocations4500Frame.Add(GeneralMath.Round(oWindowRefined.StartX - lWindows(0).StartX + 4, 0.25F, GeneralMath.RoundDirection.Nearest))
                                    lPushingWeepToolNumbers.Add("#1")

                                End If
                                If oWindowRefined IsNot lWindows(lWindows.Count - 1) Then
                                    lWeepHoleLocations4500Frame.Add(GeneralMath.Round(oWindowRefined.EndX - lWindows(0).StartX - 8, 0.25F, GeneralMath.RoundDirection.Nearest))
                                    lPushingWeepToolNumbers.Add("#1")
                                End If
                            Next
                            ' The far end hole mirrors the corner hole, 5 back from the cut
                            ' length, snapped to the nearest 0.25.
                            lWeepHoleLocations4500Frame.Add(GeneralMath.Round(CSng(CDbl(sCutLength) - 5), 0.25F, GeneralMath.RoundDirection.Nearest))
                            lPushingWeepToolNumbers.Add("#1")
                        ElseIf sProductCheck = "European No Fin (2 3/8"") (60mm)" Then
                            oSMG = MullHelpers.GetSMGFromWindow(oWindow)
                            lWeepHoleLocations4500Frame.Add(3.5F) '2 3/8 from corner
                            lPushingWeepToolNumbers.Add(sProduct)
                            'Type them Parts 
                            lParts = New List(Of String)
                            For Each sPartNumber As String In Split(GetInstructionValues(oPart.Instructions("Part For Units")), ", ")
                                lParts.Add(sPartNumber)
                            Next
                            lWindows = New WindowList
                            'Capture the windows that the mull is located on. 
                            For Each oWindowRefined In oSMG.WIDs
                                If lParts.Contains(oWindowRefined.VisualIndicator) Then
                                    lWindows.Add(oWindowRefined)
                                End If
                            Next
                            For Each oWindowRefined In lWindows
                                If oWindowRefined IsNot lWindows(0) Then
                                    'Along the top
                                    lWeepHoleLocations4500Frame.Add(GeneralMath.Round(CSng(oWindowRefined.StartX - lWindows(0).StartX + 2.5), 0.25F, GeneralMath.RoundDirection.Nearest))
                                    lPushingWeepToolNumbers.Add("#1")
                                End If
                                If oWindowRefined IsNot lWindows(lWindows.Count - 1) Then
                                    lWeepHoleLocations4500Frame.Add(GeneralMath.Round(CSng(oWindowRefined.EndX - lWindows(0).StartX - 6.5), 0.25F, GeneralMath.RoundDirection.Nearest))

                                    lPushingWeepToolNumbers.Add("#1")
                                End If
                            Next
                            lWeepHoleLocations4500Frame.Add(GeneralMath.Round(CSng(CDbl(sCutLength) - 3.5), 0.25F, GeneralMath.RoundDirection.Nearest))
                            lPushingWeepToolNumbers.Add("#1")
                        End If

                        ' Added after the model branches, so a model matching neither branch still
                        ' gets this one tool number while its location list stays empty.
                        lPushingWeepToolNumbers.Add(sProduct)

                        '********************************create a String List that holds all the weep Locations, then add in inches To the List ***************************************
                        lWeepHoleLocations4500Frame.Sort()
                        For Each fResults_From_IJoinText As Single In lWeepHoleLocations4500Frame
                            sWeepHoleLocations4500 &= CStr(fResults_From_IJoinText) & " | " 'Here are the return values
                        Next
                        'This is for the last "|" at the end of the string. 
                        If sWeepHoleLocations4500.EndsWith(" | ") = True Then sWeepHoleLocations4500 = sWeepHoleLocations4500.Remove(sWeepHoleLocations4500.Length() - 3, 3)
                        AddNewPartInstruction(oPart, "Weep Hole Locations", sWeepHoleLocations4500)

                        For Each sLines As String In lPushingWeepToolNumbers
                            sWeepHoleToolNumbers4500 &= sLines & " | "
                        Next
                        If sWeepHoleToolNumbers4500.EndsWith(" | ") = True Then sWeepHoleToolNumbers4500 = sWeepHoleToolNumbers4500.Remove(sWeepHoleToolNumbers4500.Length() - 3, 3)
                        AddNewPartInstruction(oPart, "Weep Tool Numbers", sWeepHoleToolNumbers4500)

                    End If
                End If
            Next
        Next

    End Sub

    ''' <summary>
    ''' Computes weep hole positions along a horizontal T mull post, measured from the mull's StartX
    ''' rather than from a window, and writes them with tool numbers to the part. Only a mull in the
    ''' sub-mull group whose VisualIndicator equals the part's Parts For Mull value exactly, and
    ''' whose TopWindows is set, contributes locations.
    ''' </summary>
    Private Sub AddWeepHoleLocations4500HorizontalMullPost(ByVal oWindow As AWindow, ByVal oPart As MultilevelBomPart)
        Dim oSMG As MullHelpers.SubMullGroup

        Dim sCutLength As String = CStr(GetInstructionValues_Numeric(oPart.Instructions("Cut Length")))

        Dim sProductCheck As String = GetInstructionValues(oPart.Instructions("Part Type"))
        Dim sPartType As Object = GetInstructionValues(oPart.Instructions("Part Orientation"))

        Dim sWeepHoleLocationsHorizontalMullPost As String = ""
        Dim sWeepHoleToolNumbersHorizontalMullPost As String = ""

        Dim lWeepHoleLocationsHorizontalMullPost As New List(Of Single)
        Dim lPushingWeepToolNumbersMullPost As New List(Of String)

        ' Tool set used for both end holes of the mull post.
        Dim sProduct As String = "#1 & #3"

        oSMG = MullHelpers.GetSMGFromWindow(oWindow)
        Dim sPartsList As String
        For Each oMullGroup As Mull In oSMG.Mulls
            sPartsList = GetInstructionValues(oPart.Instructions("Parts For Mull"))
            If sPartsList = oMullGroup.VisualIndicator Then
                If oMullGroup.TopWindows IsNot Nothing Then
                    lWeepHoleLocationsHorizontalMullPost.Add(5) 'Location from Frame Corner #1
                    lPushingWeepToolNumbersMullPost.Add(sProduct)
                    ' Each top window except the first gets a hole 4 after its start, and each
                    ' except the last a hole 8.812 before its end. For a mull starting at 10 with
                    ' top windows spanning 10 to 40 and 40 to 70 and a cut length of 60, the raw
                    ' values are 5, 21.188, 34 and 55, and 21.188 snaps to 21.25.
                    For Each oWindowTops As AWindow In oMullGroup.TopWindows
                        If oWindowTops IsNot oMullGroup.TopWindows(0) Then 'Location center to center
                            lWeepHoleLocationsHorizontalMullPost.Add(GeneralMath.Round(oWindowTops.StartX - oMullGroup.StartX + 4, 0.25F, GeneralMath.RoundDirection.Nearest))
                            lPushingWeepToolNumbersMullPost.Add("#1")
                        End If

                        If oWindowTops IsNot oMullGroup.TopWindows(oMullGroup.TopWindows.Count - 1) Then
                            lWeepHoleLocationsHorizontalMullPost.Add(GeneralMath.Round(CSng(oWindowTops.EndX - oMullGroup.StartX - 8.812), 0.25F, GeneralMath.RoundDirection.Nearest))
                            lPushingWeepToolNumbersMullPost.Add("#1")
                        End If
                    Next

                    lWeepHoleLocationsHorizontalMullPost.Add(GeneralMath.Round(CSng(CDbl(sCutLength) - 5), 0.25F, GeneralMath.RoundDirection.Nearest))
                    lPushingWeepToolNumbersMullPost.Add("#1")


                End If
            End If
        Next

        ' Added even when no mull matched, so the part then gets an empty location string and the
        ' single tool set "#1 & #3".
        lPushingWeepToolNumbersMullPost.Add(sProduct)

        ' Sorted and joined like the frame version, with the trailing separator trimmed.
        lWeepHoleLocationsHorizontalMullPost.Sort()
        For Each fResultsto_Join_Horizontal_Mull As Single In lWeepHoleLocationsHorizontalMullPost
            sWeepHoleLocationsHorizontalMullPost &= CStr(fResultsto_Join_Horizontal_Mull) & " | " 'Here are the return values
        Next
        'This is for the last "|" at the end of the string. 
        If sWeepHoleLocationsHorizontalMullPost.EndsWith(" | ") = True Then sWeepHoleLocationsHorizontalMullPost = sWeepHoleLocationsHorizontalMullPost.Remove(sWeepHoleLocationsHorizontalMullPost.Length() - 3, 3)
        AddNewPartInstruction(oPart, "Weep Hole Locations", sWeepHoleLocationsHorizontalMullPost)

        For Each sLines1152 As String In lPushingWeepToolNumbersMullPost
            sWeepHoleToolNumbersHorizontalMullPost &= sLines1152 & " | "
        Next
        If sWeepHoleToolNumbersHorizontalMullPost.EndsWith(" | ") = True Then sWeepHoleToolNumbersHorizontalMullPost = sWeepHoleToolNumbersHorizontalMullPost.Remove(sWeepHoleToolNumbersHorizontalMullPost.Length() - 3, 3)
        AddNewPartInstruction(oPart, "Weep Tool Numbers", sWeepHoleToolNumbersHorizontalMullPost)

    End Sub

#End Region

End Class
