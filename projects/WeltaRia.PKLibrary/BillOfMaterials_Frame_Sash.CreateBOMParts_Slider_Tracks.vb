' Builds the bill-of-materials parts for the sill and head tracks of a sliding window. After
' reading product and unit answers from the back end and adding the species and finish
' instructions to the assembly, it rotates the frame segments and walks them in order. A sill
' segment yields a vinyl sill track with weep and screw hole positions chosen by product name and
' call width, then a set of foam and rubber parts created by lookup. A head segment yields a vinyl
' head track and a jambliner foam strip. One instruction list is shared by every part call in
' every pass, and the assembly's parts are sorted once at the end.
Imports System.Data.SqlClient
Imports VB = Microsoft.VisualBasic
Imports ZALDETIA.Composite.BackEndLookup
Imports ZALDETIA.Composite.Shared

Partial Public Class BillOfMaterials_Frame_Sash
    Inherits WeltaRia.VSAPKLibrary

#Region "Custom BOM Routines - Slide Tracks"

    ''' <summary>
    ''' oSegs is passed ByVal, so reassigning it to the rotated array below changes only the local
    ''' reference and not the caller's variable.
    ''' </summary>
    Private Sub CreateBOMParts_Slider_Tracks(ByVal oWindow As AWindow, ByVal oAssembly As CommonLibrary.MultilevelBom, ByVal oSegs As CompSegment())

        Dim oCommon As VSACommon = oWindow.ParentCommon
        Dim fnh As Boolean = If(oWindow.SeriesName.ToString = "Ultra Series", True, False)

        Dim oCS As CompSettings
        Dim oBOMInstructions As CommonLibrary.MultilevelBomInstructionList
        Dim dtlenght As Single
        Dim oWindowWidth As Single = oWindow.Width
        Dim sashtrackLength As Single
        Dim sJambLiner As String
        Dim sSubUnit As String
        ' These back-end answers are all read once before the loop; sSubUnit alone decides whether
        ' sill parts, head parts or both are produced.
        Dim sProdName As String = CustomString("ReturnWindowProductName", Nothing, oWindow)
        Dim WidthName As String = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Model", True, "")
        Dim Performance As String = GetQuestionCurrentBackEndValue(oWindow, "Performance", "Performance", True, "")

        sJambLiner = GetQuestionCurrentBackEndValue(oWindow, "Hardware-Accessaries", "Jambliner", True, "")
        sSubUnit = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Sub Unit Type", True, "")

        ' This one list is created once and only ever added to, so every part created later in the
        ' method is handed the instructions added by all earlier steps, including those from
        ' earlier segments.
        oBOMInstructions = New CommonLibrary.MultilevelBomInstructionList

        Dim sprodseq As String = CustomString("ReturnProductSequenceCodeFrame", oWindow.ParentCommon, oWindow)


        ' Called before the three reads below, which take "Exterior Color", "Finish Type" and
        ' "Interior Species" from oAssembly.Instructions.
        AddSpeciesFinishAssemblyInstructions_Frames_All(oWindow, oAssembly)
        Dim sExtColor As String = GetInstructionValues(oAssembly.Instructions("Exterior Color"))
        Dim sFin As String = GetInstructionValues(oAssembly.Instructions("Finish Type"))
        Dim sSpecies As String = GetInstructionValues(oAssembly.Instructions("Interior Species"))


        ' The segments are rotated before the loop, so the orientation order seen below, and the
        ' previous and next neighbours, follow the rotated array.
        oSegs = RotateCompSegments(oSegs)

        Dim sModelDesc As String = ""
        Dim sModel As String = ""
        Dim sTempLength As String = ""
        Dim sCompName As String = ""


        oCS = Nothing

        dtlenght = 0.0
        sashtrackLength = 0.0

        ' An empty segment array skips the loop entirely, and the method then only sorts the
        ' existing parts.
        For I As Integer = 0 To oSegs.Length - 1
            Dim oseg As CompSegment = oSegs(I)

            Dim opos As String = oseg.Orientation.ToString
            ' The previous and next indices wrap around the array: with four segments, I = 0 takes
            ' index 3 as previous and I = 3 takes index 0 as next.
            Dim oprev As Integer = I - 1
            If oprev < 0 Then oprev = oSegs.Length - 1
            Dim oprevSeg As CompSegment = oSegs(oprev)
            Dim oprevPos As String = oprevSeg.Orientation.ToString
            Dim oNext As Integer = I + 1
            If oNext > oSegs.Length - 1 Then oNext = 0
            Dim oNextSeg As CompSegment = oSegs(oNext)
            Dim oNextPos As String = oNextSeg.Orientation.ToString
            ' The Object value 14 is converted to Single when assigned; a LeftSide segment puts it
            ' in the first cut angle, a RightSide segment in the second, and every other
            ' orientation leaves both angles at 0.
            Dim iDimDepth As Object = 14
            Dim cutAngle1 As Single = 0.0
            Dim cutAngle2 As Single = 0.0
            If opos = "LeftSide" Then
                cutAngle1 = iDimDepth
                cutAngle2 = 0.0
            ElseIf opos = "RightSide" Then
                cutAngle1 = 0.0
                cutAngle2 = iDimDepth
            Else
                cutAngle1 = 0.0
                cutAngle2 = 0.0
            End If

            Dim CutWidth As Single = 0.0
            Dim CutDepth As Single = 0.0
            Dim CutSpline As Single = 0.0
            Dim sBackerRod As Single = 0.0
            Dim dTrackLength As Single = 0.0
            ' The call width is compared below as exact display text, so any spelling not listed
            ' in a Case leaves the hole positions at 0.
            Dim sCallWidth As String = oWindow.Dimensions("Call Width").CurrentAnswer.DisplayName

            Dim dWp1 As Single = 0.0
            Dim dWp2 As Single = 0.0
            Dim dSc1 As Single = 0.0
            Dim dSc2 As Single = 0.0

            ' A sill segment is processed when the sub unit contains "Bottom", contains "All" or
            ' is empty, so an empty sub unit produces both sill and head parts.
            If (sSubUnit.Contains("Bottom") And opos = "Sill") Or (((sSubUnit = "") Or sSubUnit.Contains("All")) And opos = "Sill") Then
                sModel = "B5071"
                sModelDesc = "Sill Track"

                sCompName = BOM_CreatePartDescription(sModelDesc, "", "", opos, False)
                Dim dWp As Single = 1
                Dim dSC As Single = 3

                ' These two instructions are added for every sill, whichever product name applies.
                oBOMInstructions.Add(New CommonLibrary.MultilevelBomInstruction("Weep Hole Location 1", dWp))
                oBOMInstructions.Add(New CommonLibrary.MultilevelBomInstruction("Screw Hole Location From Both Edges", dSC))

                If sProdName = "Double Sliding Window" Then
                    Dim o1301 As Single = oWindow.glass(1).Width

                    ' The double-slider track length is twice glass(1).Width plus 5 less the
                    ' window width; glass widths of 30 and a window width of 59 give 60 + 5 - 59 =
                    ' 6.
                    dTrackLength = (o1301 * 2) + 5 - oWindowWidth
                    ' There is no Case Else, so an unlisted call width keeps all four positions at
                    ' 0, the same result as "Custom".
                    Select Case sCallWidth
                        Case "16"
                            dWp1 = 8.125
                            dWp2 = 15.25
                            dSc1 = 13.3125
                            dSc2 = 23.656
                        Case "20"
                            dWp1 = 10.125
                            dWp2 = 19.25
                            dSc1 = 16
                            dSc2 = 29
                        Case "24"
                            dWp1 = 12.125
                            dWp2 = 23.25
                            dSc1 = 18.656
                            dSc2 = 34.3125
                        Case "28"
                            dWp1 = 14.125
                            dWp2 = 27.25
                            dSc1 = 21.3125
                            dSc2 = 39.656
                        Case "32"
                            dWp1 = 16.125
                            dWp2 = 31.25
                            dSc1 = 24
                            dSc2 = 45
                        Case "Custom"
                            dWp1 = 0
                            dWp2 = 0
                            dSc1 = 0
                            dSc2 = 0

                    End Select
                    ' The comparison re-reads the same display name that sCallWidth came from, so
                    ' the remodel table is reached whenever that name contains "(Remod)".
                    If sCallWidth = oWindow.Dimensions("Call Width").CurrentAnswer.DisplayName Then
                        If sCallWidth.Contains("(Remod)") Then
                            ' Remodel names match none of the cases above, so their values start
                            ' at 0 here; "2-0 (Remod)" sets only the first weep hole and leaves
                            ' the other three at 0.
                            Select Case sCallWidth
                                Case "2-0 (Remod)"
                                    dWp1 = 6
                                    dWp2 = 0
                                    dSc1 = 0
                                    dSc2 = 0
                                Case "3-0 (Remod)"
                                    dWp1 = 8
                                    dWp2 = 0
                                    dSc1 = 12
                                    dSc2 = 22
                                Case "4-0 (Remod)"
                                    dWp1 = 10
                                    dWp2 = 19
                                    dSc1 = 16.5
                                    dSc2 = 30
                                Case "5-0 (Remod)"
                                    dWp1 = 12
                                    dWp2 = 23
                                    dSc1 = 20.3125
                                    dSc2 = 37.656
                                Case "6-0 (Remod)"
                                    dWp1 = 14
                                    dWp2 = 27
                                    dSc1 = 24.3125
                                    dSc2 = 45.656
                            End Select
                        End If
                    End If
                    ' These four hole positions are added for double sliders only; triple sliders
                    ' add their own four below, and any other product name adds none.
                    oBOMInstructions.Add(New CommonLibrary.MultilevelBomInstruction("Weep Hole Location A", dWp1))
                    oBOMInstructions.Add(New CommonLibrary.MultilevelBomInstruction("Weep Hole Location B", dWp2))
                    oBOMInstructions.Add(New CommonLibrary.MultilevelBomInstruction("Screw Hole Location A", dSc1))
                    oBOMInstructions.Add(New CommonLibrary.MultilevelBomInstruction("Screw Hole Location B", dSc2))
                ElseIf sProdName = "Triple Sliding Window" Then
                    Dim o1301 As Single = oWindow.glass(0).Width
                    Dim o1302 As Single = oWindow.glass(1).Width
                    Dim o1303 As Single = oWindow.glass(2).Width

                    ' The triple-slider track length sums all three glass widths, adds 6.25 and
                    ' subtracts the window width; widths of 20, 40 and 20 in an 85 window give 80
                    ' + 6.25 - 85 = 1.25.
                    dTrackLength = o1301 + o1302 + o1303 + 6.25 - oWindowWidth

                    Select Case sCallWidth
                        Case "16/32/16"
                            dWp1 = 8.125
                            dWp2 = 15.25
                            dSc1 = 16
                            dSc2 = 29
                        Case "20/40/20"
                            dWp1 = 10.125
                            dWp2 = 19.25
                            dSc1 = 18.656
                            dSc2 = 34.3125
                        ' "20/48/20" uses exactly the same four positions as "20/40/20".
                        Case "20/48/20"
                            dWp1 = 10.125
                            dWp2 = 19.25
                            dSc1 = 18.656
                            dSc2 = 34.3125
                        Case "24/48/24"
                            dWp1 = 12.125
                            dWp2 = 23.25
                            dSc1 = 21.3125
                            dSc2 = 39.656
                        Case "Custom"
                            dWp1 = 0
                            dWp2 = 0
                            dSc1 = 0
                            dSc2 = 0
                    End Select
                    oBOMInstructions.Add(New CommonLibrary.MultilevelBomInstruction("Weep Hole Location A", dWp1))
                    oBOMInstructions.Add(New CommonLibrary.MultilevelBomInstruction("Weep Hole Location B", dWp2))
                    oBOMInstructions.Add(New CommonLibrary.MultilevelBomInstruction("Screw Hole Location A", dSc1))
                    oBOMInstructions.Add(New CommonLibrary.MultilevelBomInstruction("Screw Hole Location B", dSc2))
                End If
                ' For a sill segment the orientation is "Sill", so both cut angles passed here are
                ' 0.
                oBOMInstructions.AddRange(AddBevelAndEdgeAngleInstructions(cutAngle1, cutAngle2))
                ' oCS is passed as the last argument here and then handed to
                ' CreatePartGeoBOM_CreatePart together with the track length.
                CreatePartGeoBOM_GetCompSettings(CutWidth, CutDepth, CutSpline, 0, sBackerRod, 0, 0, 0, "", "", "", _
                                                     "SD", "", "", "", "", "", "", "SD", "", "", "", oCS)
                ' dTrackLength stays 0 when the product is neither the double nor the triple
                ' slider.
                CreatePartGeoBOM_CreatePart(sCompName, sModel, "Vinyl Component", sModelDesc, dTrackLength, oCS, oWindow, oAssembly, oSegs, oseg, oBOMInstructions)

                sModel = "BFMSL"
                sModelDesc = "Sash Bumper BG SL"
                sCompName = BOM_CreatePartDescription(sModelDesc, "", "", opos, False)
                ' Triple sliders take two sash bumpers and every other product takes one.
                If sProdName = "Triple Sliding Window" Then
                    Call CreatePartByLookup(oAssembly, "FOAM,RUBBER-SLIDER", sModel, "5016845", sCompName, 2, "", sModelDesc, sprodseq, oBOMInstructions, Nothing)
                Else
                    Call CreatePartByLookup(oAssembly, "FOAM,RUBBER-SLIDER", sModel, "5016845", sCompName, 1, "", sModelDesc, sprodseq, oBOMInstructions, Nothing)
                End If

                sModel = "BFMSL"
                sModelDesc = "Center Plug Sill LG WH SL"
                sCompName = BOM_CreatePartDescription(sModelDesc, "", "", opos, False)
                If sProdName = "Triple Sliding Window" Then
                    Call CreatePartByLookup(oAssembly, "FOAM, RUBBER-SLIDER", sModel, "5085090", sCompName, 2, "", sModelDesc, sprodseq, oBOMInstructions, Nothing)
                Else
                    Dim floatSashLength As Single = oWindow.glass(1).Width

                    ' The cut length is glass(1).Width plus 2, so a width of 30 gives 32; the
                    ' small plug below adds a second "Cut Length" instruction with the same value.
                    dtlenght = floatSashLength + 2
                    oBOMInstructions.Add(New CommonLibrary.MultilevelBomInstruction("Cut Length", dtlenght))
                    Call CreatePartByLookup(oAssembly, "FOAM, RUBBER-SLIDER", sModel, "5085090", sCompName, 1, "", sModelDesc, sprodseq, oBOMInstructions, Nothing)
                End If

                sModel = "BFMSL"
                sModelDesc = "Center Plug Sill SM WH SL"
                sCompName = BOM_CreatePartDescription(sModelDesc, "", "", opos, False)
                If sProdName = "Triple Sliding Window" Then
                    Call CreatePartByLookup(oAssembly, "FOAM, RUBBER-SLIDER", sModel, "5085090", sCompName, 2, "", sModelDesc, sprodseq, oBOMInstructions, Nothing)
                Else
                    Dim floatSashLength As Single = oWindow.glass(1).Width

                    dtlenght = floatSashLength + 2
                    oBOMInstructions.Add(New CommonLibrary.MultilevelBomInstruction("Cut Length", dtlenght))
                    Call CreatePartByLookup(oAssembly, "FOAM, RUBBER-SLIDER", sModel, "5085090", sCompName, 1, "", sModelDesc, sprodseq, oBOMInstructions, Nothing)
                End If

                sModel = "BFMSL"
                sModelDesc = "End Pad Sill L WH SL"
                sCompName = BOM_CreatePartDescription(sModelDesc, "", "", opos, False)
                ' The left and right end pads are separate lookups, one of each per sill.
                Call CreatePartByLookup(oAssembly, "FOAM,RUBBER-SLIDER", sModel, "5072170", sCompName, 1, "", sModelDesc, sprodseq, oBOMInstructions, Nothing)

                sModel = "BFMSL"
                sModelDesc = "End Pad Sill R WH SL"
                sCompName = BOM_CreatePartDescription(sModelDesc, "", "", opos, False)
                Call CreatePartByLookup(oAssembly, "FOAM,RUBBER-SLIDER", sModel, "5072180", sCompName, 1, "", sModelDesc, sprodseq, oBOMInstructions, Nothing)

                sModel = "BFMSL"
                sModelDesc = "End Pad Sill Open Cell SL"
                sCompName = BOM_CreatePartDescription(sModelDesc, "", "", opos, False)
                ' This part-name instruction is added just before the open-cell end pad, which is
                ' created with a quantity of 2.
                oBOMInstructions.Add(New CommonLibrary.MultilevelBomInstruction("Component Part Name", "End Pad Sill Open Cell SL"))
                Call CreatePartByLookup(oAssembly, "FOAM,RUBBER-SLIDER", sModel, "5071950", sCompName, 2, "", sModelDesc, sprodseq, oBOMInstructions, Nothing)
            End If
            ' A head segment mirrors the sill rule: processed when the sub unit contains "Top",
            ' contains "All" or is empty.
            If (sSubUnit.Contains("Top") And opos = "Head") Or (((sSubUnit = "") Or sSubUnit.Contains("All")) And opos = "Head") Then
                sModel = "B5323"
                sModelDesc = "Head Track"
                sCompName = BOM_CreatePartDescription(sModelDesc, "", "", opos, False)
                ' For a head segment both cut angles are 0, because only LeftSide and RightSide
                ' set a nonzero angle.
                oBOMInstructions.AddRange(AddBevelAndEdgeAngleInstructions(cutAngle1, cutAngle2))

                If sProdName = "Double Sliding Window" Then
                    Dim o1301 As Single = oWindow.glass(1).Width

                    ' The head track uses 4.906 where the sill uses 5; glass widths of 30 in a 59
                    ' window give 60 + 4.906 - 59 = 5.906.
                    dTrackLength = (o1301 * 2) + 4.906 - oWindowWidth
                ElseIf sProdName = "Triple Sliding Window" Then
                    Dim o1301 As Single = oWindow.glass(0).Width
                    Dim o1302 As Single = oWindow.glass(1).Width
                    Dim o1303 As Single = oWindow.glass(2).Width

                    ' The triple head adds 6.156 where the triple sill adds 6.25, so the same 20,
                    ' 40, 20 glass in an 85 window gives 1.156.
                    dTrackLength = o1301 + o1302 + o1303 + 6.156 - oWindowWidth
                End If

                CreatePartGeoBOM_GetCompSettings(CutWidth, CutDepth, CutSpline, 0, sBackerRod, 0, 0, 0, "", "", "", _
                                                     "SD", "", "", "", "", "", "", "SD", "", "", "", oCS)
                CreatePartGeoBOM_CreatePart(sCompName, sModel, "Vinyl Component", sModelDesc, dTrackLength, oCS, oWindow, oAssembly, oSegs, oseg, oBOMInstructions)

                sModel = "B9008"
                sModelDesc = "Jambliner Foam 1/2X2-7/8"
                sCompName = BOM_CreatePartDescription(sModelDesc, "", "", opos, False)
                ' The jambliner foam is cut 1.59375 shorter than the head segment, so a 36 segment
                ' gives 34.40625.
                dtlenght = oseg.CompLength - 1.59375
                oBOMInstructions.Add(New CommonLibrary.MultilevelBomInstruction("Cut Length", dtlenght))
                Call CreatePartByLookup(oAssembly, "Weatherstrip", sModel, "5003820", sCompName, 1, "", sModelDesc, sprodseq, oBOMInstructions, Nothing)
            End If
        Next
        ' Sorting runs once, after every segment has added its parts.
        oAssembly.Parts.Sort()

    End Sub
#End Region

End Class
