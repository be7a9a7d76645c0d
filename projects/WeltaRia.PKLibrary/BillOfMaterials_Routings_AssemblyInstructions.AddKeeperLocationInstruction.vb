' Builds assembly instructions for one window's multilevel BOM: keeper and snubber hardware
' positions, hung-sash handle positions and quantities, and a lock quantity. Each routine reads
' the window's product name, series, dimensions or configured question answers. It picks values
' from hard-coded height or width bands and appends named entries to the assembly's Instructions
' collection. Each non-zero keeper or snubber position is added twice: once as a decimal and once
' as a fractional-inch string on a 1/64 grid with a trailing inch mark. The handle and lock
' routines read instructions already attached to the assembly and its parts (Glass Location, Part
' Type, Quantity, Cut Length), so those must be filled in before these routines run.
Imports System.Data.SqlClient
Imports System.Math
Imports WeltaRia.VSAPLibraryInterface

Imports TormeVex
Imports ZALDETIA.ClassLibrary

Partial Public Class BillOfMaterials_Routings_AssemblyInstructions
    Inherits WeltaRia.VSAPKLibrary


#Region "Private POCO Support Functions"
    ''' <summary>
    ''' Works out up to five keeper positions from product name, series, a Unit/Vintage question
    ''' answer and window height, then appends a decimal and a fractional instruction for each
    ''' non-zero one. Position 1 is a fixed offset per series and hardware choice. Positions 2 to 5
    ''' come from height bands, so taller windows get more keepers.
    ''' </summary>
    Private Sub AddKeeperLocationInstruction(ByVal oWindow As WeltaRia.AWindow, ByVal oAssembly As CommonLibrary.MultilevelBom)
        'Keeper Locations vary among different products and series...

        Dim sProductName As String = CSSharedFunctions.CustomString("ReturnWindowProductName", Nothing, oWindow)
        ' Zero is the "no keeper here" marker. Any position a branch leaves at zero is left out of
        ' the output entirely, so a table entry of 0 cannot be emitted.
        Dim fKeeperLoc1 As Single = 0
        Dim fKeeperLoc2 As Single = 0
        Dim fKeeperLoc3 As Single = 0
        Dim fKeeperLoc4 As Single = 0
        Dim fKeeperLoc5 As Single = 0
        Dim fWidth As Single = oWindow.Width
        Dim fHeight As Single = oWindow.Height

        ' This holds the back-end value of the Unit/Vintage question. Only the Casement Latitude
        ' branch compares it, against "Truth 14 Series", to pick between two tables that differ
        ' mainly in the fractional tail of the highest keeper (for example 21.14063 against
        ' 21.15625).
        Dim sLockDirection As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Vintage", True)

        ' Product names other than "Casement" and "Awnings" match no case. All positions then stay
        ' zero and no instruction is added.
        Select Case sProductName
            Case "Casement"
                ' A series other than Latitude or Windquest also leaves every position at zero,
                ' including position 1.
                Select Case oWindow.SeriesName
                    Case "Latitude Series"
                        fKeeperLoc1 = 2.41

                        If sLockDirection = "Truth 14 Series" Then
                            ' Bands are half-open ranges [low, high), each 4 inches wide. A height
                            ' below 19.9375 matches none, so only position 1 (2.41) is emitted.
                            ' Example: height 30 falls in [27.9375, 31.9375), giving position 2 =
                            ' 21.14063.
                            If fHeight >= 19.9375 And fHeight < 23.9375 Then
                                fKeeperLoc2 = 13.1875
                            ElseIf fHeight >= 23.9375 And fHeight < 27.9375 Then
                                fKeeperLoc2 = 17.14063
                            ElseIf fHeight >= 27.9375 And fHeight < 31.9375 Then
                                fKeeperLoc2 = 21.14063
                            ElseIf fHeight >= 31.9375 And fHeight < 35.9375 Then
                                fKeeperLoc2 = 25.14063
                            ElseIf fHeight >= 35.9375 And fHeight < 39.9375 Then
                                fKeeperLoc2 = 16.3125
                                fKeeperLoc3 = 29.14063
                            ElseIf fHeight >= 39.9375 And fHeight < 43.9375 Then
                                fKeeperLoc2 = 18.3125
                                fKeeperLoc3 = 33.14063
                            ElseIf fHeight >= 43.9375 And fHeight < 47.9375 Then
                                fKeeperLoc2 = 20.3125
                                fKeeperLoc3 = 37.14063
                            ElseIf fHeight >= 47.9375 And fHeight < 51.9375 Then
                                fKeeperLoc2 = 22.3125
                                fKeeperLoc3 = 41.14063
                            ElseIf fHeight >= 51.9375 And fHeight < 55.9375 Then
                                fKeeperLoc2 = 24.3125
                                fKeeperLoc3 = 45.14063
                            ElseIf fHeight >= 55.9375 And fHeight < 59.9375 Then
                                fKeeperLoc2 = 26.3125
                                fKeeperLoc3 = 49.14063
                            ElseIf fHeight >= 59.9375 And fHeight < 63.9375 Then
                                fKeeperLoc2 = 28.3125
                                fKeeperLoc3 = 53.14063
                            ElseIf fHeight >= 63.9375 And fHeight < 67.9375 Then
                                fKeeperLoc2 = 30.3125
                                fKeeperLoc3 = 57.14063
                            ElseIf fHeight >= 67.9375 Then
                                fKeeperLoc2 = 22.09375
                                fKeeperLoc3 = 41.78125
                                fKeeperLoc4 = 61.14063
                            End If
                        Else
                            ' Same band edges as the Truth 14 table. Only the last position in
                            ' each band and the final position 4 (61.125) differ.
                            If fHeight >= 19.9375 And fHeight < 23.9375 Then
                                fKeeperLoc2 = 13.1875
                            ElseIf fHeight >= 23.9375 And fHeight < 27.9375 Then
                                fKeeperLoc2 = 17.15625
                            ElseIf fHeight >= 27.9375 And fHeight < 31.9375 Then
                                fKeeperLoc2 = 21.15625
                            ElseIf fHeight >= 31.9375 And fHeight < 35.9375 Then
                                fKeeperLoc2 = 25.15625
                            ElseIf fHeight >= 35.9375 And fHeight < 39.9375 Then
                                fKeeperLoc2 = 16.3125
                                fKeeperLoc3 = 29.15625
                            ElseIf fHeight >= 39.9375 And fHeight < 43.9375 Then
                                fKeeperLoc2 = 18.3125
                                fKeeperLoc3 = 33.15625
                            ElseIf fHeight >= 43.9375 And fHeight < 47.9375 Then
                                fKeeperLoc2 = 20.3125
                                fKeeperLoc3 = 37.15625
                            ElseIf fHeight >= 47.9375 And fHeight < 51.9375 Then
                                fKeeperLoc2 = 22.3125
                                fKeeperLoc3 = 41.15625
                            ElseIf fHeight >= 51.9375 And fHeight < 55.9375 Then
                                fKeeperLoc2 = 24.3125
                                fKeeperLoc3 = 45.15625
                            ElseIf fHeight >= 55.9375 And fHeight < 59.9375 Then
                                fKeeperLoc2 = 26.3125
                                fKeeperLoc3 = 49.15625
                            ElseIf fHeight >= 59.9375 And fHeight < 63.9375 Then
                                fKeeperLoc2 = 28.3125
                                fKeeperLoc3 = 53.15625
                            ElseIf fHeight >= 63.9375 And fHeight < 67.9375 Then
                                fKeeperLoc2 = 30.3125
                                fKeeperLoc3 = 57.15625
                            ElseIf fHeight >= 67.9375 Then
                                fKeeperLoc2 = 22.09375
                                fKeeperLoc3 = 41.78125
                                fKeeperLoc4 = 61.125
                            End If
                        End If
                    Case "Windquest Series"
                        ' Reads the same Unit/Vintage answer again. "Roto Hardware" uses 6-inch
                        ' bands starting at 21.25. Any other answer, including an empty one, falls
                        ' to Case Else with 4-inch bands starting at 19.4375.
                        Select Case CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Vintage", True)
                            Case "Roto Hardware"
                                fKeeperLoc1 = 2.5625
                                ' Heights under 21.25 match no band, so Roto Casement windows that
                                ' short get only keeper position 1 (2.5625).
                                If fHeight >= 21.25 And fHeight < 27.25 Then
                                    fKeeperLoc2 = 14.625
                                ElseIf fHeight >= 27.25 And fHeight < 33.25 Then
                                    fKeeperLoc2 = 20.53125
                                ElseIf fHeight >= 33.25 And fHeight < 39.25 Then
                                    fKeeperLoc2 = 14.625
                                    fKeeperLoc3 = 26.421875
                                ElseIf fHeight >= 39.25 And fHeight < 45.25 Then
                                    fKeeperLoc2 = 17.625
                                    fKeeperLoc3 = 32.421875
                                ElseIf fHeight >= 45.25 And fHeight < 51.25 Then
                                    fKeeperLoc2 = 14.65625
                                    fKeeperLoc3 = 26.484375
                                    fKeeperLoc4 = 38.328125
                                ElseIf fHeight >= 51.25 And fHeight < 57.25 Then
                                    fKeeperLoc2 = 16.875
                                    fKeeperLoc3 = 30.265625
                                    fKeeperLoc4 = 44.328125
                                ElseIf fHeight >= 57.25 And fHeight < 63.25 Then
                                    fKeeperLoc2 = 18.640625
                                    fKeeperLoc3 = 34.5
                                    fKeeperLoc4 = 48.65625
                                ElseIf fHeight >= 63.25 And fHeight < 69.25 Then
                                    ' A fifth keeper is set only in the two highest Roto bands,
                                    ' from 63.25 upward. This is the only place in the Casement
                                    ' tables where position 5 is non-zero.
                                    fKeeperLoc2 = 16.125
                                    fKeeperLoc3 = 29.515625
                                    fKeeperLoc4 = 42.90625
                                    fKeeperLoc5 = 56.296875
                                ElseIf fHeight >= 69.25 Then
                                    fKeeperLoc2 = 17.65625
                                    fKeeperLoc3 = 32.515625
                                    fKeeperLoc4 = 47.375
                                    fKeeperLoc5 = 62.21875
                                End If
                            Case Else
                                ' The non-Roto table stores its positions per slot exactly as
                                ' listed. Slot order does not follow size here: for example
                                ' position 3 can be smaller than position 2, or equal to it.
                                fKeeperLoc1 = 2.1875
                                ' Example: height 45 lies in [43.4375, 47.4375), giving position 2
                                ' = 17.90625 and position 3 = 16.90625, plus position 1 = 2.1875.
                                If fHeight >= 19.4375 And fHeight < 23.4375 Then
                                    fKeeperLoc2 = 10.8125
                                ElseIf fHeight >= 23.4375 And fHeight < 27.4375 Then
                                    fKeeperLoc2 = 14.8125
                                ElseIf fHeight >= 27.4375 And fHeight < 31.4375 Then
                                    fKeeperLoc2 = 18.8125
                                ElseIf fHeight >= 31.4375 And fHeight < 35.4375 Then
                                    fKeeperLoc2 = 22.8125
                                ElseIf fHeight >= 35.4375 And fHeight < 39.4375 Then
                                    fKeeperLoc2 = 13.90625
                                    fKeeperLoc3 = 12.90625
                                ElseIf fHeight >= 39.4375 And fHeight < 43.4375 Then
                                    fKeeperLoc2 = 15.90625
                                    fKeeperLoc3 = 14.90625
                                ElseIf fHeight >= 43.4375 And fHeight < 47.4375 Then
                                    fKeeperLoc2 = 17.90625
                                    fKeeperLoc3 = 16.90625
                                ElseIf fHeight >= 47.4375 And fHeight < 51.4375 Then
                                    fKeeperLoc2 = 19.90625
                                    fKeeperLoc3 = 18.90625
                                ElseIf fHeight >= 51.4375 And fHeight < 55.4375 Then
                                    ' From 51.4375 a fourth keeper is set. Position 4 uses
                                    ' whole-inch values (15, 17, 19, 20), and the open top band
                                    ' from 67.4375 adds a fifth at 16.
                                    fKeeperLoc2 = 11.90625
                                    fKeeperLoc3 = 15.90625
                                    fKeeperLoc4 = 15
                                ElseIf fHeight >= 55.4375 And fHeight < 59.4375 Then
                                    fKeeperLoc2 = 13.90625
                                    fKeeperLoc3 = 15.90625
                                    fKeeperLoc4 = 17
                                ElseIf fHeight >= 59.4375 And fHeight < 63.4375 Then
                                    fKeeperLoc2 = 15.90625
                                    fKeeperLoc3 = 15.90625
                                    fKeeperLoc4 = 19
                                ElseIf fHeight >= 63.4375 And fHeight < 67.4375 Then
                                    fKeeperLoc2 = 19.90625
                                    fKeeperLoc3 = 16.90625
                                    fKeeperLoc4 = 20
                                ElseIf fHeight >= 67.4375 Then
                                    fKeeperLoc2 = 11.90625
                                    fKeeperLoc3 = 15.90625
                                    fKeeperLoc4 = 15
                                    fKeeperLoc5 = 16
                                End If
                        End Select
                End Select

            ' Awning keepers repeat the Casement structure with fewer bands. At most four
            ' positions are ever set here, and the Latitude branch ignores the Unit/Vintage
            ' answer.
            Case "Awnings"
                Select Case oWindow.SeriesName
                    Case "Latitude Series"
                        fKeeperLoc1 = 2.41
                        If fHeight >= 19.9375 And fHeight < 23.9375 Then
                            fKeeperLoc2 = 13.1875
                        ElseIf fHeight >= 23.9375 And fHeight < 27.9375 Then
                            fKeeperLoc2 = 17.14063
                        ElseIf fHeight >= 27.9375 And fHeight < 35.5 Then
                            fKeeperLoc2 = 21.14063
                        ElseIf fHeight >= 35.5 Then
                            fKeeperLoc2 = 21.14063
                        End If
                    Case "Windquest Series"
                        ' The Roto awning table ends at 51.25 with no open top band. Heights of
                        ' 51.25 or more, like heights under 21.25, get only position 1.
                        Select Case CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Vintage", True)
                            Case "Roto Hardware"
                                fKeeperLoc1 = 2.5625
                                If fHeight >= 21.25 And fHeight < 27.25 Then
                                    fKeeperLoc2 = 14.625
                                ElseIf fHeight >= 27.25 And fHeight < 33.25 Then
                                    fKeeperLoc2 = 20.5625
                                ElseIf fHeight >= 33.25 And fHeight < 39.25 Then
                                    fKeeperLoc2 = 14.625
                                    fKeeperLoc3 = 26.421875
                                ElseIf fHeight >= 39.25 And fHeight < 45.25 Then
                                    fKeeperLoc2 = 17.625
                                    fKeeperLoc3 = 32.421875
                                ElseIf fHeight >= 45.25 And fHeight < 51.25 Then
                                    fKeeperLoc2 = 14.65625
                                    fKeeperLoc3 = 26.484375
                                    fKeeperLoc4 = 38.328125
                                End If
                            Case Else
                                fKeeperLoc1 = 2.1875
                                If fHeight >= 19.4375 And fHeight < 23.4375 Then
                                    fKeeperLoc2 = 10.8125
                                ElseIf fHeight >= 23.4375 And fHeight < 27.4375 Then
                                    fKeeperLoc2 = 14.8125
                                ElseIf fHeight >= 27.4375 And fHeight < 31.4375 Then
                                    fKeeperLoc2 = 18.8125
                                ElseIf fHeight >= 31.4375 And fHeight < 35.4375 Then
                                    fKeeperLoc2 = 22.8125
                                ElseIf fHeight >= 35.4375 And fHeight < 39.4375 Then
                                    fKeeperLoc2 = 13.90625
                                    fKeeperLoc3 = 12.90625
                                ElseIf fHeight >= 39.4375 And fHeight < 43.4375 Then
                                    fKeeperLoc2 = 15.90625
                                    fKeeperLoc3 = 14.90625
                                ElseIf fHeight >= 43.4375 And fHeight < 47.4375 Then
                                    fKeeperLoc2 = 17.90625
                                    fKeeperLoc3 = 16.90625
                                ElseIf fHeight >= 47.4375 Then
                                    fKeeperLoc2 = 19.90625
                                    fKeeperLoc3 = 18.90625
                                End If
                        End Select
                End Select
        End Select

        ' Each position is handled on its own. A zero position 2 does not stop a non-zero position
        ' 3 from being emitted, and no compaction happens here, unlike the snubber routine. For
        ' each position the decimal instruction is added just before its fractional twin.
        If fKeeperLoc1 <> 0 Then
            Dim sValueGF2 As String
            Dim tmpKeeperLocInstruction1 As New TormeVex.MultilevelBomInstruction("Keeper Location 1", fKeeperLoc1)
            oAssembly.Instructions.Add(tmpKeeperLocInstruction1)
            ' Step 0.015625 is 1/64 inch, using the library's default rounding overload. The
            ' four-quote literal appends a single double-quote character as the inch mark.
            sValueGF2 = TormeVex.GeneralMath.ConvertDecimalToFraction(fKeeperLoc1, 0.015625) & """"
            Dim tmpKeeperLocInstruction1GF As New TormeVex.MultilevelBomInstruction("Keeper Location 1 (Fractional Inches)", sValueGF2)
            oAssembly.Instructions.Add(tmpKeeperLocInstruction1GF)
        End If

        ' Same pattern for the second keeper, under the fixed name "Keeper Location 2" with its
        ' fractional twin.
        If fKeeperLoc2 <> 0 Then
            Dim sValueGF3 As String
            Dim tmpKeeperLocInstruction2 As New TormeVex.MultilevelBomInstruction("Keeper Location 2", fKeeperLoc2)
            oAssembly.Instructions.Add(tmpKeeperLocInstruction2)
            sValueGF3 = TormeVex.GeneralMath.ConvertDecimalToFraction(fKeeperLoc2, 0.015625) & """"
            Dim tmpKeeperLocInstruction2GF As New TormeVex.MultilevelBomInstruction("Keeper Location 2 (Fractional Inches)", sValueGF3)
            oAssembly.Instructions.Add(tmpKeeperLocInstruction2GF)
        End If

        ' Position 3 is emitted even when position 2 was zero, so the instruction names always
        ' match the table slot rather than a running count.
        If fKeeperLoc3 <> 0 Then
            Dim sValueGF4 As String
            Dim tmpKeeperLocInstruction3 As New TormeVex.MultilevelBomInstruction("Keeper Location 3", fKeeperLoc3)
            oAssembly.Instructions.Add(tmpKeeperLocInstruction3)
            sValueGF4 = TormeVex.GeneralMath.ConvertDecimalToFraction(fKeeperLoc3, 0.015625) & """"
            Dim tmpKeeperLocInstruction3GF As New TormeVex.MultilevelBomInstruction("Keeper Location 3 (Fractional Inches)", sValueGF4)
            oAssembly.Instructions.Add(tmpKeeperLocInstruction3GF)
        End If

        ' Position 4 is only non-zero in the tallest Casement bands and in some Roto awning bands.
        If fKeeperLoc4 <> 0 Then
            Dim sValueGF5 As String
            Dim tmpKeeperLocInstruction4 As New TormeVex.MultilevelBomInstruction("Keeper Location 4", fKeeperLoc4)
            oAssembly.Instructions.Add(tmpKeeperLocInstruction4)
            sValueGF5 = TormeVex.GeneralMath.ConvertDecimalToFraction(fKeeperLoc4, 0.015625) & """"
            Dim tmpKeeperLocInstruction4GF As New TormeVex.MultilevelBomInstruction("Keeper Location 4 (Fractional Inches)", sValueGF5)
            oAssembly.Instructions.Add(tmpKeeperLocInstruction4GF)
        End If

        ' Position 5 is set only by Windquest Casement tables, in their highest bands.
        If fKeeperLoc5 <> 0 Then
            Dim sValueGF6 As String
            Dim tmpKeeperLocInstruction5 As New TormeVex.MultilevelBomInstruction("Keeper Location 5", fKeeperLoc5)
            oAssembly.Instructions.Add(tmpKeeperLocInstruction5)
            sValueGF6 = TormeVex.GeneralMath.ConvertDecimalToFraction(fKeeperLoc5, 0.015625) & """"
            Dim tmpKeeperLocInstruction5GF As New TormeVex.MultilevelBomInstruction("Keeper Location 5 (Fractional Inches)", sValueGF6)
            oAssembly.Instructions.Add(tmpKeeperLocInstruction5GF)
        End If

    End Sub

    ''' <summary>
    ''' Works out up to two snubber positions from the assembly name (Frame or Sash), product,
    ''' series and either height (Casement) or width (Awnings). It then moves a lone second position
    ''' into slot 1 and appends a decimal and a fractional instruction for each non-zero position.
    ''' </summary>
    Private Sub AddSnubberLocationInstruction(ByVal oWindow As WeltaRia.AWindow, ByVal oAssembly As CommonLibrary.MultilevelBom)
        'Snubber locations vary among different products and series...
        Dim sProductName As String = CSSharedFunctions.CustomString("ReturnWindowProductName", Nothing, oWindow)
        Dim fSnubberLoc1 As Single = 0
        Dim fSnubberLoc2 As Single = 0
        Dim fWidth As Single = oWindow.Width
        Dim fHeight As Single = oWindow.Height

        ' Only assemblies named exactly "Frame" or "Sash" get snubbers. Any other name leaves both
        ' positions zero and adds nothing.
        Select Case oAssembly.Name
            Case "Frame"
                Select Case sProductName
                    Case "Casement"
                        Select Case oWindow.SeriesName
                            Case "Latitude Series"
                                ' Latitude casement frames under 47.5 high get no snubber. Taller
                                ' ones get the midpoint minus 0.53125. Example: height 60 gives 30
                                ' - 0.53125 = 29.46875.
                                If fHeight < 47.5 Then
                                    fSnubberLoc1 = 0
                                Else
                                    fSnubberLoc1 = (fHeight / 2) - 0.53125
                                End If
                            Case "Windquest Series"
                                ' Each ElseIf tests only an upper bound, so the bands are
                                ' [previous bound, this bound). The 35.5 to 47.5 bands set only
                                ' slot 2, which the step after the Select moves into slot 1.
                                ' Example: height 38 sets slot 2 = 11.125, which is emitted as
                                ' Snubber Location 1.
                                If fHeight < 29.5 Then
                                    fSnubberLoc1 = 10.625
                                ElseIf fHeight < 35.5 Then
                                    fSnubberLoc1 = 13.625
                                ElseIf fHeight < 41.5 Then
                                    fSnubberLoc2 = 11.125
                                ElseIf fHeight < 47.5 Then
                                    fSnubberLoc2 = 13.125
                                ElseIf fHeight < 53.5 Then
                                    fSnubberLoc1 = 22.625
                                    fSnubberLoc2 = 11.3125
                                ElseIf fHeight < 59.5 Then
                                    fSnubberLoc1 = 26.625
                                    fSnubberLoc2 = 13
                                ElseIf fHeight < 65.5 Then
                                    fSnubberLoc1 = 28.625
                                    fSnubberLoc2 = 14.3125
                                ElseIf fHeight < 72.5 Then
                                    fSnubberLoc1 = 31.625
                                    fSnubberLoc2 = 15.8125
                                Else 'Unspecified
                                    fSnubberLoc1 = 34.625
                                    fSnubberLoc2 = 17.3125
                                End If
                        End Select
                    Case "Awnings"
                        Select Case oWindow.SeriesName
                            Case "Latitude Series"
                                ' Latitude awnings centre a single snubber on the width at every
                                ' size. Example: width 36 gives 18.
                                fSnubberLoc1 = fWidth / 2
                            Case "Windquest Series"
                                ' Windquest awning frames use width bands with the same
                                ' slot-2-only middle bands as the casement table. Widths of 47.5
                                ' or more all share the last pair.
                                If fWidth < 23.5 Then
                                    fSnubberLoc1 = 8.625
                                ElseIf fWidth < 29.5 Then
                                    fSnubberLoc1 = 10.625
                                ElseIf fWidth < 35.5 Then
                                    fSnubberLoc1 = 13.625
                                ElseIf fWidth < 41.5 Then
                                    fSnubberLoc2 = 11.125
                                ElseIf fWidth < 47.5 Then
                                    fSnubberLoc2 = 13.125
                                Else
                                    fSnubberLoc1 = 22.625
                                    fSnubberLoc2 = 11.3125
                                End If
                        End Select
                End Select
            Case "Sash"
                Select Case sProductName
                    Case "Casement"
                        Select Case oWindow.SeriesName
                            Case "Latitude Series"
                                If fHeight < 47.5 Then
                                    fSnubberLoc1 = 0
                                Else
                                    ' The sash uses a larger offset than the frame (1.59375
                                    ' against 0.53125). Example: height 60 gives 30 - 1.59375 =
                                    ' 28.40625.
                                    fSnubberLoc1 = (fHeight / 2) - 1.59375
                                End If
                            Case "Windquest Series"
                                If fHeight < 29.5 Then
                                    fSnubberLoc1 = 9.875
                                ElseIf fHeight < 35.5 Then
                                    fSnubberLoc1 = 12.875
                                ElseIf fHeight < 41.5 Then
                                    ' Slot-2-only bands again, moved into slot 1 below. From 47.5
                                    ' up both slots are set, with slot 2 the larger value on the
                                    ' sash.
                                    fSnubberLoc2 = 10.625
                                ElseIf fHeight < 47.5 Then
                                    fSnubberLoc2 = 12.625
                                ElseIf fHeight < 53.5 Then
                                    fSnubberLoc1 = 11
                                    fSnubberLoc2 = 21.875
                                ElseIf fHeight < 59.5 Then
                                    fSnubberLoc1 = 12.5
                                    fSnubberLoc2 = 21.875
                                ElseIf fHeight < 65.5 Then
                                    fSnubberLoc1 = 14
                                    fSnubberLoc2 = 27.875
                                ElseIf fHeight < 72.5 Then
                                    fSnubberLoc1 = 15.5
                                    fSnubberLoc2 = 30.875
                                Else 'Unspecified
                                    fSnubberLoc1 = 17
                                    fSnubberLoc2 = 33.875
                                End If
                        End Select
                    Case "Awnings"
                        Select Case oWindow.SeriesName
                            Case "Latitude Series"
                                fSnubberLoc1 = fWidth / 2
                            Case "Windquest Series"
                                ' Sash awning widths use the frame's band edges, with positions
                                ' 0.75 smaller in the single-snubber bands (for example 7.875
                                ' against 8.625).
                                If fWidth < 23.5 Then
                                    fSnubberLoc1 = 7.875
                                ElseIf fWidth < 29.5 Then
                                    fSnubberLoc1 = 9.875
                                ElseIf fWidth < 35.5 Then
                                    fSnubberLoc1 = 12.875
                                ElseIf fWidth < 41.5 Then
                                    fSnubberLoc2 = 10.375
                                ElseIf fWidth < 47.5 Then
                                    fSnubberLoc2 = 12.375
                                Else 'Unspecified
                                    fSnubberLoc1 = 21.875
                                    fSnubberLoc2 = 10.5625
                                End If
                        End Select
                End Select

        End Select

        ' Compaction step: if only slot 2 was set, its value moves to slot 1, so output never
        ' names "Snubber Location 2" without a "Snubber Location 1". The test is > 0 rather than
        ' <> 0, so only a positive slot 2 is moved.
        If fSnubberLoc1 = 0 And fSnubberLoc2 > 0 Then
            fSnubberLoc1 = fSnubberLoc2
            fSnubberLoc2 = 0
        End If

        ' Unlike the keeper and handle routines, the fractional strings here ask for Nearest
        ' rounding explicitly.
        If fSnubberLoc1 <> 0 Then
            Dim tmpSnubberLocInstruction1 As New TormeVex.MultilevelBomInstruction("Snubber Location 1", fSnubberLoc1)
            oAssembly.Instructions.Add(tmpSnubberLocInstruction1)
            ' Example: Latitude frame height 60.1 gives 30.05 - 0.53125 = 29.51875. That is 1889.2
            ' sixty-fourths, and nearest rounding takes 1889/64, which is 29 33/64.
            Dim sValueGF2 As String = TormeVex.GeneralMath.ConvertDecimalToFraction(fSnubberLoc1, 0.015625, TormeVex.GeneralMath.RoundDirection.Nearest) & """"
            Dim tmpSnubberLocInstruction1GF As New TormeVex.MultilevelBomInstruction("Snubber Location 1 (Fractional Inches)", sValueGF2)
            oAssembly.Instructions.Add(tmpSnubberLocInstruction1GF)
        End If

        ' Slot 2 is emitted only when both slots were set, because a lone slot 2 was already moved
        ' into slot 1.
        If fSnubberLoc2 <> 0 Then
            Dim tmpSnubberLocInstruction2 As New TormeVex.MultilevelBomInstruction("Snubber Location 2", fSnubberLoc2)
            oAssembly.Instructions.Add(tmpSnubberLocInstruction2)
            Dim sValueGF3 As String = TormeVex.GeneralMath.ConvertDecimalToFraction(fSnubberLoc2, 0.015625, TormeVex.GeneralMath.RoundDirection.Nearest) & """"
            Dim tmpSnubberLocInstruction2GF As New TormeVex.MultilevelBomInstruction("Snubber Location 2 (Fractional Inches)", sValueGF3)
            oAssembly.Instructions.Add(tmpSnubberLocInstruction2GF)
        End If
    End Sub

    ''' <summary>
    ''' Adds handle quantity and handle position instructions for Latitude Series sashes. The
    ''' position is half the matching rail or stile cut length, or a fixed offset when a sash has
    ''' two handles. After the early exits, exactly three instructions are always appended, holding
    ''' "N/A" when nothing was found.
    ''' </summary>
    Private Sub AddHungHandleLocationInstructions(ByVal oWindow As WeltaRia.AWindow, ByVal oAssembly As CommonLibrary.MultilevelBom)

        ' Every non-Latitude window returns here without adding any instruction.
        If oWindow.SeriesName.ToString <> "Latitude Series" Then
            Exit Sub
        End If

        ' The Top Sash Handle answer is only consulted for "Sash - Top". Bottom and side sashes
        ' are handled whatever the answer.
        Dim sHungHandle As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Hardware-Accessories", "Top Sash Handle", True)
        Dim sAssemblyName As String = oAssembly.Name
        Dim fHandleLocation As Single = 0
        Dim sHandleQuantity As String = "N/A"
        Dim sHandleLocation As String = "N/A"
        Dim sGlassLoation As String = ""
        ' The Instructions lookup by name can give Nothing, hence the check. Without a Glass
        ' Location entry the value stays empty, so Contains("Lock") below is false.
        If Not oAssembly.Instructions("Glass Location") Is Nothing Then sGlassLoation = oAssembly.Instructions("Glass Location").Value
        ' Slider products get handle instructions only when their Glass Location mentions "Lock".
        ' A slider with no Glass Location exits with nothing added. For other product types Glass
        ' Location is ignored.
        If oWindow.ProductType.ToString.Contains("Slider") And Not sGlassLoation.Contains("Lock") Then
            Exit Sub
        End If

        ' Any other assembly name skips the search but still reaches the end, which appends
        ' quantity "N/A" and location "N/A".
        Select Case sAssemblyName
            Case "Sash - Top"
                If sHungHandle = "Yes" Then
                    ' Every part tagged Part Type "Handle" is visited with no early exit. A later
                    ' handle part with a Quantity overwrites the quantity, while the location
                    ' keeps whatever an earlier match set.
                    For Each oPart As TormeVex.MultilevelBomPart In oAssembly.Parts
                        If Not oPart.Instructions("Part Type") Is Nothing AndAlso oPart.Instructions("Part Type").Value = "Handle" Then
                            If Not oPart.Instructions("Quantity") Is Nothing Then
                                sHandleQuantity = oPart.Instructions("Quantity").Value
                                ' Quantity is compared as text. Only exactly "1" or "2" set a
                                ' position, so any other value (for example "3" or "1.0") leaves
                                ' the location at "N/A".
                                If sHandleQuantity = "1" Then
                                    For Each oSubPart As TormeVex.MultilevelBomPart In oAssembly.Parts
                                        If oSubPart.Description.Contains("Rail Top") Then
                                            If Not oSubPart.Instructions("Cut Length") Is Nothing Then
                                                If IsNumeric(oSubPart.Instructions("Cut Length").Value) Then
                                                    Dim fRailLength As Single = oSubPart.Instructions("Cut Length").Value
                                                    ' Half the first numeric "Rail Top" cut length,
                                                    ' snapped to the 1/64 grid. Example: cut length 30.5
                                                    ' gives 15.25, which is already on the grid.
                                                    fHandleLocation = TormeVex.GeneralMath.Round(fRailLength / 2, 0.015625, 1)
                                                    sHandleLocation = TormeVex.GeneralMath.ConvertDecimalToFraction(fHandleLocation, 0.015625) & """"
                                                    ' Exit For leaves only the inner rail search, so the
                                                    ' first rail with a numeric cut length wins and the
                                                    ' outer handle loop continues.
                                                    Exit For
                                                End If
                                            End If
                                        End If
                                    Next
                                ElseIf sHandleQuantity = "2" Then
                                    ' Two handles on a top sash use a fixed 7.875 (7 7/8 inch),
                                    ' not the rail length.
                                    fHandleLocation = 7.875
                                    sHandleLocation = TormeVex.GeneralMath.ConvertDecimalToFraction(fHandleLocation, 0.015625) & """"
                                End If

                            End If
                        End If
                    Next
                End If
            ' The bottom sash mirrors the top-sash logic. It searches "Rail Bottom" parts and uses
            ' a fixed 8.125 for two handles, and it does not depend on the Top Sash Handle answer.
            Case "Sash - Bottom"
                For Each oPart As TormeVex.MultilevelBomPart In oAssembly.Parts
                    If Not oPart.Instructions("Part Type") Is Nothing AndAlso oPart.Instructions("Part Type").Value = "Handle" Then
                        If Not oPart.Instructions("Quantity") Is Nothing Then
                            sHandleQuantity = oPart.Instructions("Quantity").Value
                            If sHandleQuantity = "1" Then
                                For Each oSubPart As TormeVex.MultilevelBomPart In oAssembly.Parts
                                    If oSubPart.Description.Contains("Rail Bottom") Then
                                        If Not oSubPart.Instructions("Cut Length") Is Nothing Then
                                            If IsNumeric(oSubPart.Instructions("Cut Length").Value) Then
                                                Dim fRailLength As Single = oSubPart.Instructions("Cut Length").Value
                                                fHandleLocation = TormeVex.GeneralMath.Round(fRailLength / 2, 0.015625, 1)
                                                sHandleLocation = TormeVex.GeneralMath.ConvertDecimalToFraction(fHandleLocation, 0.015625) & """"
                                                Exit For
                                            End If
                                        End If
                                    End If
                                Next
                            ElseIf sHandleQuantity = "2" Then
                                fHandleLocation = 8.125
                                sHandleLocation = TormeVex.GeneralMath.ConvertDecimalToFraction(fHandleLocation, 0.015625) & """"
                            End If
                        End If
                    End If
                Next
            ' Side sashes force the quantity to "1" without looking at any Part Type. The location
            ' is half the first "Stile" part with a numeric cut length, or "N/A" if there is none.
            Case "Sash - Left", "Sash - Right"
                sHandleQuantity = "1"
                For Each oPart As TormeVex.MultilevelBomPart In oAssembly.Parts
                    If oPart.Description.Contains("Stile") Then
                        If Not oPart.Instructions("Cut Length") Is Nothing Then
                            If IsNumeric(oPart.Instructions("Cut Length").Value) Then
                                Dim fRailLength As Single = oPart.Instructions("Cut Length").Value
                                fHandleLocation = TormeVex.GeneralMath.Round(fRailLength / 2, 0.015625, 1)
                                sHandleLocation = TormeVex.GeneralMath.ConvertDecimalToFraction(fHandleLocation, 0.015625) & """"
                                Exit For
                            End If
                        End If
                    End If
                Next
        End Select

        ' The order of addition is fixed: Handle Quantity, then Handle Location, then its
        ' fractional twin.
        Dim tmpHungHandleInstruction2 As New TormeVex.MultilevelBomInstruction("Handle Quantity", sHandleQuantity)
        oAssembly.Instructions.Add(tmpHungHandleInstruction2)

        ' The instruction is built with the numeric position. If no position was resolved, its
        ' value is replaced with "N/A" so a meaningless 0 is never emitted.
        Dim tmpHungHandleInstruction1 As New TormeVex.MultilevelBomInstruction("Handle Location", fHandleLocation)
        If sHandleLocation = "N/A" Then tmpHungHandleInstruction1.Value = "N/A"
        oAssembly.Instructions.Add(tmpHungHandleInstruction1)

        ' This carries the fraction string, or "N/A" when no position was found.
        Dim tmpHungHandleInstruction1GF As New TormeVex.MultilevelBomInstruction("Handle Location (Fractional Inches)", sHandleLocation)
        oAssembly.Instructions.Add(tmpHungHandleInstruction1GF)

    End Sub

    ''' <summary>
    ''' Appends one "Lock Quantity" instruction taken from the first part tagged Part Type "Lock" or
    ''' "Keeper" that also has a Quantity instruction. The value is copied as text; if no such part
    ''' exists it is "N/A".
    ''' </summary>
    Private Sub AddHungLockQuantityInstruction(ByVal oWindow As WeltaRia.AWindow, ByVal oAssembly As CommonLibrary.MultilevelBom)
        Dim sLockQuantity As String = "N/A"

        For Each oPart As TormeVex.MultilevelBomPart In oAssembly.Parts
            If Not oPart.Instructions("Part Type") Is Nothing AndAlso (oPart.Instructions("Part Type").Value = "Lock" Or oPart.Instructions("Part Type").Value = "Keeper") Then
                If Not oPart.Instructions("Quantity") Is Nothing Then
                    sLockQuantity = oPart.Instructions("Quantity").Value
                    ' The first matching part ends the search, so when an assembly has both a lock
                    ' part and a keeper part, whichever comes first in Parts sets the quantity.
                    Exit For
                End If
            End If
        Next

        Dim tmpHungHandleInstruction1 As New TormeVex.MultilevelBomInstruction("Lock Quantity", sLockQuantity)
        oAssembly.Instructions.Add(tmpHungHandleInstruction1)

    End Sub
#End Region


End Class
