' Adds the wooden shipping-crate pieces for one window assembly to a bill of materials, with
' cutting and sorting instructions for each piece. Dimensions come from the window, from its
' question answers and from instructions already on the assembly. The crate's overall sizes are
' first written back onto the assembly as instructions. Each piece is then built as a
' MultilevelBomPart, tagged through AddNewPartInstruction and appended to oAssembly.Parts. Runs
' longer than stock (96 for plywood, 120 for skid lumber) are split into full stock pieces plus
' one cutoff piece.
Imports System.Math
Imports System.Data.SqlClient
Imports System.Reflection
Imports VB = Microsoft.VisualBasic
Imports VSA = Visual_Systems_Architecture

Imports TormeVex
Imports WeltaRia
Imports ZALDETIA.DataLibrary
Imports ZALDETIA.ClassLibrary
Imports WeltaRia.WindowLibrary
Imports ZALDETIA.PK1000
Imports ZALDETIA.PK2000
Imports ZALDETIA.PK3000
Imports ZALDETIA.CommonConstants
Imports ZALDETIA.PKLibrary.CADParameterNames

Partial Public Class BillOfMaterials_Routings_AssemblyInstructions
    Inherits WeltaRia.VSAPKLibrary

#Region "Part - Assembly Instructions Generators"

    ''' <summary>
    ''' Chooses the crate layout from the assembly name. "Frame" must match exactly and gets a full
    ''' plywood-and-skid crate with top, sides, bottom and ends. Any name containing "Panel" or
    ''' "Sash" gets a lumber-only crate with sides and ends. Any other name adds nothing. sngWidth,
    ''' sngJambDepth, sngHeight and sngCutLength are reused from section to section, so each part
    ''' uses whatever values were last assigned above it.
    ''' </summary>
    Private Sub AddCrateLumberPartsAndInstructions(ByVal oWindow As AWindow, ByVal oAssembly As MultilevelBom, ByVal strReportInstuctionName As String)
        'KEEP.....for individual components
        Dim sngWidth As Single = 0.0 '54
        Dim sngHeight As Single = 0.0 '16.5
        Dim sngJambDepth As Single = 0.0
        Dim sngDoorPly As Single = 0.25 'If triple - triple thickness

        Dim sngQuantity As Single = 0.0
        Dim sngCutLength As Single = 0.0
        Dim sngCutWidth As Single = 0.0
        Dim strComponentName As String = "CrateLumber-Plywood"
        Dim strComponentSkidName As String = "CrateLumber-SkidBoard"
        Dim sngCrateHeight As Single = oWindow.Height
        Dim sngCrateWidth As Single = oWindow.Width
        Dim i As Integer = 0

        Dim sngQuantplyWood As Single = 0
        Dim sngQuantSkidBoard As Single = 0
        Dim sngOverallLength As Single = 0.0
        Dim sngOverallWidth As Single = 0.0
        Dim sngCutLengthRemainder As Single = 0.0
        Dim sngMaximumLengthOfPly As Single = 96.0
        Dim strJambDepth As String = ""
        Dim strTempJambDepth As String = ""
        Dim strDetectedJambDepth As String = ""

        Dim oPlywoodPart As MultilevelBomPart
        Dim oPlywoodPartRemainder As MultilevelBomPart
        Dim oLumberPart As MultilevelBomPart
        Dim oLumberPartRemainder As MultilevelBomPart
        Dim oSidePlywoodPart As MultilevelBomPart
        Dim oSidePlywoodPartRemainder As MultilevelBomPart
        Dim oSideLumberPart As MultilevelBomPart

        Dim strLumberPartNameSide As String = "CrateLumber-SkidBoard"
        Dim strLumberPartName As String = "CrateLumber-SkidBoard"
        Dim strPlywoodPartName As String = "CrateLumber-Plywood"
        Dim iPartCount As Integer = 0

        Dim oLumberPartBase As MultilevelBomPart
        Dim oLumberPartBaseRemainder As MultilevelBomPart
        Dim oLumberPlywoodBase As MultilevelBomPart
        Dim oLumberPlywoodBaseRemainder As MultilevelBomPart
        Dim oEndsPlywood As MultilevelBomPart

        Dim oLumberPartBaseTop As MultilevelBomPart
        Dim oLumberPartBaseBottom As MultilevelBomPart

        ' Frame crate. Its length follows the window width and its depth follows the jamb depth.
        ' The height is fixed.
        If oAssembly.Name = "Frame" Then
            'HARD CODE THE DIMENSIONS Because the front view is not drawn orthogonally - for now....cause of jambdepth.
            sngWidth = oWindow.Width
            AddNewAssemblyInstruction(oAssembly, "Box Size Width", CStr(oWindow.Width)) 'CAD Param
            AddNewAssemblyInstruction(oAssembly, "Box Size Height", CStr(oWindow.Height)) 'CAD Param
            ' The raw answer text is kept in strDetectedJambDepth for the instruction written
            ' below. Only a copy is stripped and parsed.
            strDetectedJambDepth = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow.ParentWrapping, "Casing-Jambs-Trim", "Jamb Depth", True)
            strJambDepth = strDetectedJambDepth
            Dim sngTemp As Single = 0.0
            ' Removes the trailing inch mark so that only number text reaches Frac2Num.
            If strJambDepth.EndsWith(Chr(34)) Then
                strJambDepth = strJambDepth.Replace(Chr(34), "")
            End If
            sngTemp = CSng(Frac2Num(strJambDepth))
            sngJambDepth = sngTemp

            AddNewAssemblyInstruction(oAssembly, "Jamb Depth", strDetectedJambDepth)

            ' The crate height is fixed at 16.5 no matter what oWindow.Height is. The same value
            ' is later the cut width of the side plywood, and it plus 0.5 is the side skid length.
            sngHeight = 16.5

            ' Rounds with a step of 0.25/16 = 0.015625 in the Up direction, before any derived
            ' size is written out.
            sngWidth = GeneralMath.Round(sngWidth, 0.25 / 16, GeneralMath.RoundDirection.Up)
            sngJambDepth = GeneralMath.Round(sngJambDepth, 0.25 / 16, GeneralMath.RoundDirection.Up)

            ' Length is width + 6.5, so a width of 150 gives 156.5. Width is jamb + 3.9375, so a
            ' jamb of 4.5625 gives 8.5.
            AddNewAssemblyInstruction(oAssembly, "Overall Crate Length", CStr(sngWidth + 6.5))
            AddNewAssemblyInstruction(oAssembly, "Overall Crate Width", CStr(sngJambDepth + 3.9375))
            AddNewAssemblyInstruction(oAssembly, "Overall Crate Height", CStr(sngHeight))


            sngCutLength = sngWidth + 6.5

            ' Counts the full 96 sheets by rounding down. 156.5 / 96 gives 1, and 200 / 96 gives
            ' 2.
            sngQuantplyWood = GeneralMath.Round(sngCutLength / 96, 0, GeneralMath.RoundDirection.Down)
            If sngQuantplyWood = 0 Then sngQuantplyWood = 1


            ' A full-sheet line is added only when the run is over 96. It is a single part whose
            ' quantity is the sheet count and whose pieces are 96 long.
            If sngCutLength > 96 Then
                'Find out how many pieces of wood
                'Subtract sngCutLength by sngQuantPlyWood * 96"
                oPlywoodPart = New MultilevelBomPart(strPlywoodPartName, 1)
                oPlywoodPart.Description = "1/2" & Chr(34) & " Plywood Top 96" & Chr(34)
                AddNewPartInstruction(oPlywoodPart, "Quantity", CStr(sngQuantplyWood))
                AddNewPartInstruction(oPlywoodPart, "Cut Length", CStr(96))
                AddNewPartInstruction(oPlywoodPart, "Cut Width", CStr(sngJambDepth + 3.9375))
                AddNewPartInstruction(oPlywoodPart, "Part Type Sort", "A Top Parts")
                AddNewPartInstruction(oPlywoodPart, strReportInstuctionName, "Crate Lumber")
                AddNewPartInstruction(oPlywoodPart, "Sort Parts", 1005)
                AddNewPartInstruction(oPlywoodPart, "Part Type", "Crate Lumber")
                AddNewPartInstruction(oPlywoodPart, "Profile", "CrateLumber")
                oAssembly.Parts.Add(oPlywoodPart)
            End If

            ' Over 96, the top cutoff gets 2 more than the exact leftover. For 156.5 that is 156.5
            ' - 96 + 2 = 62.5. The side and bottom plywood cutoffs below do not add the 2.
            sngCutLengthRemainder = sngCutLength - (96 * sngQuantplyWood) + 2
            ' At or under 96" the sheet count is forced to 1 and no full sheet is added, so the
            ' remainder is ignored and the whole length becomes the single cutoff. Example:
            ' width 54 gives 60.5 - 96 + 2 = -33.5, so the cutoff is 60.5.
            If sngCutLength <= 96 Then sngCutLengthRemainder = sngCutLength


            ' The top cutoff is added in every case, as one piece. At or under 96 it is the whole
            ' top.
            oPlywoodPartRemainder = New MultilevelBomPart(strPlywoodPartName, 1)
            oPlywoodPartRemainder.Description = "1/2" & Chr(34) & " Plywood Top Cutoff"
            AddNewPartInstruction(oPlywoodPartRemainder, "Quantity", CStr(1))
            AddNewPartInstruction(oPlywoodPartRemainder, "Cut Length", CStr(sngCutLengthRemainder))
            AddNewPartInstruction(oPlywoodPartRemainder, "Cut Width", CStr(sngJambDepth + 3.9375))
            AddNewPartInstruction(oPlywoodPartRemainder, "Part Type Sort", "A Top Parts")
            AddNewPartInstruction(oPlywoodPartRemainder, "Sort Parts", 1010)
            AddNewPartInstruction(oPlywoodPartRemainder, strReportInstuctionName, "Crate Lumber")
            AddNewPartInstruction(oPlywoodPartRemainder, "Part Type", "Crate Lumber")
            AddNewPartInstruction(oPlywoodPartRemainder, "Profile", "CrateLumber")
            oAssembly.Parts.Add(oPlywoodPartRemainder)


            'Top and bottom of boxes
            sngQuantSkidBoard = 2.0
            ' The top takes two skid boards plus one for each full sheet, so a width of 150 gives
            ' 3. This count is read again for the side skids further down.
            If sngCutLength > 96 Then
                sngQuantSkidBoard = sngQuantSkidBoard + sngQuantplyWood
            End If

            oLumberPartBaseTop = New MultilevelBomPart(strLumberPartName, 1)
            oLumberPartBaseTop.Description = "3 1/2" & Chr(34) & " Skid Lumber Top"
            AddNewPartInstruction(oLumberPartBaseTop, "Quantity", CStr(sngQuantSkidBoard))
            ' Skid length is the top width plus 1.5. With a jamb of 4.5625 that is 8.5 + 1.5 = 10.
            AddNewPartInstruction(oLumberPartBaseTop, "Cut Length", CStr(sngJambDepth + 3.9375 + 1.5))
            AddNewPartInstruction(oLumberPartBaseTop, "Cut Width", CStr(3.5))
            AddNewPartInstruction(oLumberPartBaseTop, "Part Type Sort", "A Top Parts")
            AddNewPartInstruction(oLumberPartBaseTop, "Sort Parts", 15)
            AddNewPartInstruction(oLumberPartBaseTop, strReportInstuctionName, "Crate Lumber")
            AddNewPartInstruction(oLumberPartBaseTop, "Part Type", "Crate Lumber")
            AddNewPartInstruction(oLumberPartBaseTop, "Profile", "CrateLumber")
            oAssembly.Parts.Add(oLumberPartBaseTop)


            'Sides

            sngCutLength = sngWidth + 6.5

            ' The sides repeat the top's run length and sheet count, because both span the crate
            ' length.
            sngQuantplyWood = GeneralMath.Round(sngCutLength / 96, 0, GeneralMath.RoundDirection.Down)
            If sngQuantplyWood = 0 Then sngQuantplyWood = 1


            If sngCutLength > 96 Then
                'Find out how many pieces of wood
                'Subtract sngCutLength by sngQuantPlyWood * 96"
                oSidePlywoodPart = New MultilevelBomPart(strPlywoodPartName, 1)
                oSidePlywoodPart.Description = "3/4" & Chr(34) & " Plywood Sides 96" & Chr(34)
                ' Doubled because there are two sides. One full sheet per side gives a quantity of
                ' 2.
                AddNewPartInstruction(oSidePlywoodPart, "Quantity", CStr(sngQuantplyWood * 2))
                AddNewPartInstruction(oSidePlywoodPart, "Cut Length", CStr(96))
                AddNewPartInstruction(oSidePlywoodPart, "Cut Width", CStr(sngHeight))
                AddNewPartInstruction(oSidePlywoodPart, "Part Type Sort", "B Side Parts")
                AddNewPartInstruction(oSidePlywoodPart, "Sort Parts", 5)
                AddNewPartInstruction(oSidePlywoodPart, strReportInstuctionName, "Crate Lumber")
                AddNewPartInstruction(oSidePlywoodPart, "Part Type", "Crate Lumber")
                AddNewPartInstruction(oSidePlywoodPart, "Profile", "CrateLumber")
                oAssembly.Parts.Add(oSidePlywoodPart)
            End If

            ' Exact leftover with no allowance. For 156.5 it is 60.5, and at or under 96 it is the
            ' whole run.
            sngCutLengthRemainder = sngCutLength - (96 * sngQuantplyWood)
            If sngCutLength <= 96 Then sngCutLengthRemainder = sngCutLength


            oSidePlywoodPartRemainder = New MultilevelBomPart(strPlywoodPartName, 1)
            oSidePlywoodPartRemainder.Description = "3/4" & Chr(34) & " Plywood Sides Cutoff"
            ' Two cutoffs, one for each side, whatever the length.
            AddNewPartInstruction(oSidePlywoodPartRemainder, "Quantity", CStr(2))
            AddNewPartInstruction(oSidePlywoodPartRemainder, "Cut Length", CStr(sngCutLengthRemainder))
            AddNewPartInstruction(oSidePlywoodPartRemainder, "Cut Width", CStr(sngHeight))
            AddNewPartInstruction(oSidePlywoodPartRemainder, "Part Type Sort", "B Side Parts")
            AddNewPartInstruction(oSidePlywoodPartRemainder, "Sort Parts", 10)
            AddNewPartInstruction(oSidePlywoodPartRemainder, strReportInstuctionName, "Crate Lumber")
            AddNewPartInstruction(oSidePlywoodPartRemainder, "Part Type", "Crate Lumber")
            AddNewPartInstruction(oSidePlywoodPartRemainder, "Profile", "CrateLumber")
            oAssembly.Parts.Add(oSidePlywoodPartRemainder)


            'Sides Quantity
            oSideLumberPart = New MultilevelBomPart(strLumberPartNameSide, 1)
            oSideLumberPart.Description = "3 1/2" & Chr(34) & " Skid Lumber Sides"
            ' Still holds the top skid count, because it is only reassigned in the bottom lumber
            ' block. Width 54 gives 4 and width 150 gives 6. Moving that block above this one
            ' would change the quantity.
            AddNewPartInstruction(oSideLumberPart, "Quantity", CStr(sngQuantSkidBoard * 2))
            ' 16.5 + 0.5 = 17.
            AddNewPartInstruction(oSideLumberPart, "Cut Length", CStr(sngHeight + 0.5))
            AddNewPartInstruction(oSideLumberPart, "Cut Width", CStr(3.5))
            AddNewPartInstruction(oSideLumberPart, "Part Type Sort", "B Side Parts")
            AddNewPartInstruction(oSideLumberPart, "Sort Parts", 15)
            AddNewPartInstruction(oSideLumberPart, strReportInstuctionName, "Crate Lumber")
            AddNewPartInstruction(oSideLumberPart, "Part Type", "Crate Lumber")
            AddNewPartInstruction(oSideLumberPart, "Profile", "CrateLumber")
            oAssembly.Parts.Add(oSideLumberPart)


            'Bottom
            sngCutLength = sngWidth + 5

            ' The bottom run is width + 5, which is 1.5 shorter than the top. Width 150 gives 155,
            ' which is one 96 sheet with a cutoff of 59.
            sngQuantplyWood = GeneralMath.Round(sngCutLength / 96, 0, GeneralMath.RoundDirection.Down)
            If sngQuantplyWood = 0 Then sngQuantplyWood = 1


            If sngCutLength > 96 Then
                'Find out how many pieces of wood
                'Subtract sngCutLength by sngQuantPlyWood * 96"
                oLumberPlywoodBase = New MultilevelBomPart(strPlywoodPartName, 1)
                oLumberPlywoodBase.Description = "1/2" & Chr(34) & " Plywood Base 96" & Chr(34)
                AddNewPartInstruction(oLumberPlywoodBase, "Quantity", CStr(sngQuantplyWood))
                AddNewPartInstruction(oLumberPlywoodBase, "Cut Length", CStr(96))
                ' The bottom plywood is jamb + 2.9375 wide, one inch narrower than the top. The
                ' plywood ends below use the same width.
                AddNewPartInstruction(oLumberPlywoodBase, "Cut Width", CStr(sngJambDepth + 2.9375))
                AddNewPartInstruction(oLumberPlywoodBase, "Part Type Sort", "C Bottom Parts")
                AddNewPartInstruction(oLumberPlywoodBase, "Sort Parts", 5)
                AddNewPartInstruction(oLumberPlywoodBase, strReportInstuctionName, "Crate Lumber")
                AddNewPartInstruction(oLumberPlywoodBase, "Part Type", "Crate Lumber")
                AddNewPartInstruction(oLumberPlywoodBase, "Profile", "CrateLumber")
                oAssembly.Parts.Add(oLumberPlywoodBase)
            End If

            ' Exact leftover, as for the sides. At or under 96 the whole run becomes the single
            ' cutoff.
            sngCutLengthRemainder = sngCutLength - 96 * sngQuantplyWood
            If sngCutLength <= 96 Then sngCutLengthRemainder = sngCutLength

            oLumberPlywoodBaseRemainder = New MultilevelBomPart(strPlywoodPartName, 1)
            oLumberPlywoodBaseRemainder.Description = "1/2" & Chr(34) & " Plywood Base Cutoff"
            AddNewPartInstruction(oLumberPlywoodBaseRemainder, "Quantity", CStr(1))
            AddNewPartInstruction(oLumberPlywoodBaseRemainder, "Cut Length", CStr(sngCutLengthRemainder))
            AddNewPartInstruction(oLumberPlywoodBaseRemainder, "Cut Width", CStr(sngJambDepth + 2.9375))
            AddNewPartInstruction(oLumberPlywoodBaseRemainder, "Part Type Sort", "C Bottom Parts")
            AddNewPartInstruction(oLumberPlywoodBaseRemainder, "Sort Parts", 10)
            AddNewPartInstruction(oLumberPlywoodBaseRemainder, strReportInstuctionName, "Crate Lumber")
            AddNewPartInstruction(oLumberPlywoodBaseRemainder, "Part Type", "Crate Lumber")
            AddNewPartInstruction(oLumberPlywoodBaseRemainder, "Profile", "CrateLumber")
            oAssembly.Parts.Add(oLumberPlywoodBaseRemainder)

            'Bottom Lumber Parts
            sngCutLength = sngWidth + 6.5

            ' The bottom runners use 120 stock and overwrite the top skid count. The run is width
            ' + 6.5, so 156.5 gives 1 full board.
            sngQuantSkidBoard = GeneralMath.Round(sngCutLength / 120, 0, GeneralMath.RoundDirection.Down)
            If sngQuantSkidBoard = 0 Then sngQuantSkidBoard = 1

            If sngCutLength > 120 Then
                'Find out how many pieces of wood
                'Subtract sngCutLength by sngQuantPlyWood * 96"
                oLumberPartBase = New MultilevelBomPart(strLumberPartName, 1)
                oLumberPartBase.Description = "3 1/2" & Chr(34) & " Skid Lumber Base 120" & Chr(34)
                ' Two runners. Each full 120 board is therefore counted twice.
                AddNewPartInstruction(oLumberPartBase, "Quantity", CStr(sngQuantSkidBoard * 2))
                AddNewPartInstruction(oLumberPartBase, "Cut Length", CStr(120))
                AddNewPartInstruction(oLumberPartBase, "Cut Width", CStr(3.5))
                AddNewPartInstruction(oLumberPartBase, "Part Type Sort", "C Bottom Parts")
                AddNewPartInstruction(oLumberPartBase, "Sort Parts", 15)
                AddNewPartInstruction(oLumberPartBase, strReportInstuctionName, "Crate Lumber")
                AddNewPartInstruction(oLumberPartBase, "Part Type", "Crate Lumber")
                AddNewPartInstruction(oLumberPartBase, "Profile", "CrateLumber")
                oAssembly.Parts.Add(oLumberPartBase)
            End If

            ' Adds 2 like the top plywood. For 156.5 that is 156.5 - 120 + 2 = 38.5. At or under
            ' 120 the whole run is used.
            sngCutLengthRemainder = sngCutLength - (120 * sngQuantSkidBoard) + 2

            If sngCutLength <= 120 Then sngCutLengthRemainder = sngCutLength


            oLumberPartBaseRemainder = New MultilevelBomPart(strLumberPartName, 1)
            oLumberPartBaseRemainder.Description = "3 1/2" & Chr(34) & " Skid Lumber Base Cutoff"
            ' Two runner cutoffs in every case, matching the two runners.
            AddNewPartInstruction(oLumberPartBaseRemainder, "Quantity", CStr(2))
            AddNewPartInstruction(oLumberPartBaseRemainder, "Cut Length", CStr(sngCutLengthRemainder))
            AddNewPartInstruction(oLumberPartBaseRemainder, "Cut Width", CStr(3.5))
            AddNewPartInstruction(oLumberPartBaseRemainder, "Part Type Sort", "C Bottom Parts")
            AddNewPartInstruction(oLumberPartBaseRemainder, "Sort Parts", 20)
            AddNewPartInstruction(oLumberPartBaseRemainder, strReportInstuctionName, "Crate Lumber")
            AddNewPartInstruction(oLumberPartBaseRemainder, "Part Type", "Crate Lumber")
            AddNewPartInstruction(oLumberPartBaseRemainder, "Profile", "CrateLumber")
            oAssembly.Parts.Add(oLumberPartBaseRemainder)

            'Plywood Ends
            oEndsPlywood = New MultilevelBomPart(strPlywoodPartName, 1)
            oEndsPlywood.Description = "3/4" & Chr(34) & " Plywood Ends"
            AddNewPartInstruction(oEndsPlywood, "Quantity", CStr(2))
            ' The ends are always 13 long. That length does not follow sngHeight. Their width
            ' matches the bottom plywood.
            sngCutLength = 13
            AddNewPartInstruction(oEndsPlywood, "Cut Length", CStr(sngCutLength))
            AddNewPartInstruction(oEndsPlywood, "Cut Width", CStr(sngJambDepth + 2.9375))
            AddNewPartInstruction(oEndsPlywood, "Part Type Sort", "D End Parts")
            AddNewPartInstruction(oEndsPlywood, "Sort Parts", 5)
            AddNewPartInstruction(oEndsPlywood, strReportInstuctionName, "Crate Lumber")
            AddNewPartInstruction(oEndsPlywood, "Part Type", "Crate Lumber")
            AddNewPartInstruction(oEndsPlywood, "Profile", "CrateLumber")
            oAssembly.Parts.Add(oEndsPlywood)

        ElseIf (oAssembly.Name.Contains("Panel") Or oAssembly.Name.Contains("Sash")) Then

            ' A missing instruction shows up here as Nothing. The panel width is stored in
            ' sngJambDepth and the panel height in sngWidth. If either is missing or not numeric,
            ' that value stays 0, which leaves only the allowances added below.
            If Not oAssembly.Instructions.Item("Individual Panel Width") Is Nothing Then
                If (VB.IsNumeric(oAssembly.Instructions.Item("Individual Panel Width").Value)) Then
                    sngJambDepth = CStr(oAssembly.Instructions.Item("Individual Panel Width").Value)
                    AddNewAssemblyInstruction(oAssembly, "Individual Panel Width", oAssembly.Instructions.Item("Individual Panel Width").Value)
                End If
            End If
            If Not oAssembly.Instructions.Item("Individual Panel Height") Is Nothing Then
                If (VB.IsNumeric(oAssembly.Instructions.Item("Individual Panel Height").Value)) Then
                    sngWidth = CStr(oAssembly.Instructions.Item("Individual Panel Height").Value)
                    AddNewAssemblyInstruction(oAssembly, "Individual Panel Height", oAssembly.Instructions.Item("Individual Panel Height").Value)
                End If
            End If

            strTempJambDepth = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Panel Thickness", True)
            AddNewAssemblyInstruction(oAssembly, "Panel Thickness", strTempJambDepth)

            Dim strPanelType As String = "N/A"
            ' A missing "Astragal Location" instruction counts as "N/A". Any other value is
            ' treated as having an astragal.
            If Not oAssembly.Instructions.Item("Astragal Location") Is Nothing Then
                strPanelType = oAssembly.Instructions.Item("Astragal Location").Value
            End If


            ' Example: a height of 30 gives a length of 31.5. A width of 20 gives 24.5 with an
            ' astragal, or 22.75 without one.
            sngWidth += 1.5
            If strPanelType <> "N/A" Then
                sngJambDepth += 4.5
            Else
                sngJambDepth += 2.75
            End If

            ' The height is set in this order: 3 by default, 4.75 with an astragal, 3.5 for a "2
            ' 1/4"" thickness, then back to 4.75 when both apply. Reordering these steps would let
            ' 3.5 override the astragal height.
            sngHeight = 3
            If strPanelType <> "N/A" Then
                sngHeight = 4.75
            End If

            ' This is an exact string match, so a thickness written in any other form keeps the
            ' default height.
            If strTempJambDepth = "2 1/4""" Then
                sngHeight = 3.5
            End If

            If strTempJambDepth = "2 1/4""" And strPanelType <> "N/A" Then
                sngHeight = 4.75
            End If


            ' From here on the string holds sngHeight, converted by ConvertDecimalToFraction with
            ' a 0.5/32 step and an inch mark appended. It names the lumber size in each
            ' description below.
            strTempJambDepth = GeneralMath.ConvertDecimalToFraction(sngHeight, 0.5 / 32, GeneralMath.RoundDirection.Up) & Chr(34)

            ' Rounded Up with a 0.5/32 step, which is the same 0.015625 used in the frame branch.
            sngWidth = GeneralMath.Round(sngWidth, 0.5 / 32, GeneralMath.RoundDirection.Up)
            sngJambDepth = GeneralMath.Round(sngJambDepth, 0.5 / 32, GeneralMath.RoundDirection.Up)

            ' No further allowance is added here, unlike the frame crate. The overall length and
            ' width equal the cut sizes used below.
            AddNewAssemblyInstruction(oAssembly, "Overall Crate Length", CStr(sngWidth))
            AddNewAssemblyInstruction(oAssembly, "Overall Crate Width", CStr(sngJambDepth))
            AddNewAssemblyInstruction(oAssembly, "Overall Crate Height", CStr(sngHeight))

            sngCutLength = sngWidth

            ' Side boards come from 120 stock. The count rounds down and is at least 1. A length
            ' of 31.5 gives 1, but no full board is added because the run is not over 120.
            sngQuantSkidBoard = GeneralMath.Round(sngCutLength / 120, 0, GeneralMath.RoundDirection.Down)
            If sngQuantSkidBoard = 0 Then sngQuantSkidBoard = 1


            If sngCutLength > 120 Then
                'Find out how many pieces of wood
                'Subtract sngCutLength by sngQuantPlyWood * 96"
                oLumberPartBase = New MultilevelBomPart(strLumberPartName, 1)
                oLumberPartBase.Description = strTempJambDepth & " Skid Lumber Sides 120" & Chr(34)
                ' Two sides, so each full 120 board is counted twice. Its cut width is the crate
                ' height.
                AddNewPartInstruction(oLumberPartBase, "Quantity", CStr(sngQuantSkidBoard * 2))
                AddNewPartInstruction(oLumberPartBase, "Cut Length", CStr(120))
                AddNewPartInstruction(oLumberPartBase, "Cut Width", CStr(sngHeight))
                ' Panel and sash pieces sort at 9000, 9010 and 9020 under "ZCrateLumber", with
                ' report value "90-Crate Lumber". The frame crate uses lettered groups and "Crate
                ' Lumber" instead.
                AddNewPartInstruction(oLumberPartBase, "Sort Parts", 9000)
                AddNewPartInstruction(oLumberPartBase, "Part Type Sort", "ZCrateLumber")
                AddNewPartInstruction(oLumberPartBase, strReportInstuctionName, "90-Crate Lumber")
                AddNewPartInstruction(oLumberPartBase, "Part Type", "Crate Lumber")
                AddNewPartInstruction(oLumberPartBase, "Profile", "Crate")
                oAssembly.Parts.Add(oLumberPartBase)
            End If

            ' Exact leftover with no allowance. A length of 130 gives 10. At or under 120 the
            ' whole run, such as 31.5, is used.
            sngCutLengthRemainder = sngCutLength - (120 * sngQuantSkidBoard)

            If sngCutLength <= 120 Then sngCutLengthRemainder = sngCutLength

            ' Two side cutoffs are added in every case, one per side.
            oLumberPartBaseRemainder = New MultilevelBomPart(strLumberPartName, 1)
            oLumberPartBaseRemainder.Description = strTempJambDepth & " Skid Lumber Sides Cutoff"
            AddNewPartInstruction(oLumberPartBaseRemainder, "Quantity", CStr(2))
            AddNewPartInstruction(oLumberPartBaseRemainder, "Cut Length", CStr(sngCutLengthRemainder))
            AddNewPartInstruction(oLumberPartBaseRemainder, "Cut Width", CStr(sngHeight))
            AddNewPartInstruction(oLumberPartBaseRemainder, "Sort Parts", 9020)
            AddNewPartInstruction(oLumberPartBaseRemainder, "Part Type Sort", "ZCrateLumber")
            AddNewPartInstruction(oLumberPartBaseRemainder, "Part Type", "Crate Lumber")
            AddNewPartInstruction(oLumberPartBaseRemainder, "Profile", "Crate")
            AddNewPartInstruction(oLumberPartBaseRemainder, strReportInstuctionName, "90-Crate Lumber")
            oAssembly.Parts.Add(oLumberPartBaseRemainder)


            'Now lets work on the ends

            sngCutLength = sngJambDepth

            ' Two end boards, each as long as the crate width (for example 22.75) and as wide as
            ' the crate height.
            oLumberPlywoodBase = New MultilevelBomPart(strLumberPartName, 1)
            oLumberPlywoodBase.Description = strTempJambDepth & " Skid Lumber Ends"
            AddNewPartInstruction(oLumberPlywoodBase, "Quantity", CStr(2))
            AddNewPartInstruction(oLumberPlywoodBase, "Cut Length", CStr(sngCutLength))
            AddNewPartInstruction(oLumberPlywoodBase, "Cut Width", CStr(sngHeight))
            AddNewPartInstruction(oLumberPlywoodBase, "Sort Parts", 9010)
            AddNewPartInstruction(oLumberPlywoodBase, "Part Type Sort", "ZCrateLumber")
            AddNewPartInstruction(oLumberPlywoodBase, "Part Type", "Crate Lumber")
            AddNewPartInstruction(oLumberPlywoodBase, "Profile", "Crate")
            AddNewPartInstruction(oLumberPlywoodBase, strReportInstuctionName, "90-Crate Lumber")
            oAssembly.Parts.Add(oLumberPlywoodBase)

        End If

    End Sub

#End Region

End Class
