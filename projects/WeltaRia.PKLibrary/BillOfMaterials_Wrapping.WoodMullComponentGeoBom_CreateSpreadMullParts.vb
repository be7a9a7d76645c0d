' Builds the wood spread-mull parts and the ADA sill mull cover hardware for one mull inside a
' multilevel bill of materials. The spread-mull routine reads answers from the first window's
' wrapping and from each window of the sub mull group. It works out a part thickness from the
' windows on both sides of the mull, picks a Solid or Ladder build from the mull's rip width, and
' adds each part to oMullAssembly through CreatePartByLookup. The misc-parts routine adds a pair
' of shipped-loose sill mull covers when the topmost windows beside the mull start at the same
' height and both are doors or have floor sills. Both routines index Common.Windows(0), so Common
' needs at least one window.
Imports TormeVex
Imports WeltaRia
Imports ZALDETIA.SharedLibrary

Partial Public Class BillOfMaterials_Wrapping
    Inherits VSAPKLibrary

#Region "Wood Components"

#Region "Multilevel BOM"

#Region "Spread Mull Parts"

    ''' <summary>
    ''' Adds the spread-mull wood parts for oMull to oMullAssembly. It returns without adding
    ''' anything for series names containing "Vivante", and when CC_IsUserOnDevServer is False for
    ''' the first window.
    ''' </summary>
    Private Sub WoodMullComponentGeoBom_CreateSpreadMullParts(ByVal Common As WeltaRia.AVSACommon, _
                                                              ByVal oMull As WeltaRia.Mull, _
                                                              ByRef oParentMullAssembly As TormeVex.MultilevelBom, _
                                                              ByRef oMullAssembly As TormeVex.MultilevelBom)
        'Purpose : This sub is specific to a mull and multilevel bom.  Suitable for beta.

        Dim sSeriesName As String = Common.Windows(0).SeriesName.ToString()

        'Declare
        Dim iMullCounter As Integer
        ' For a horizontal mull this takes the mull height and for a vertical one the width; it
        ' becomes the part width and decides Solid versus Ladder.
        Dim dL_HeightMullStockRipAllowance As Single = 0    'Calculated length given to shop so they have enough stock for ripping.
        Dim dL_PartThickness As Single = 0
        ' Takes the other mull dimension; 0.063 is subtracted from it to give the cut length of
        ' the parts.
        Dim dL_ThicknessMullStockRipAllowance As Single = 0 'Calculated length given to shop so they have enough stock for ripping.
        ' Collects the windows on both sides of the mull; the thickness loop reads only these
        ' windows.
        Dim oWindows As WindowList = New WindowList
        Dim sMullBackendOption As String = oMull.SelectedMullOption.BackendName  'Get the appropriate back end option
        Dim bMulls As Boolean = True
        Dim dL_WidthAdjust As Single = 0
        Dim sDescriptorMBSub As String = ""
        Dim sPartNumber_Sub As String = ""
        Dim sParentPartNumber As String = ""
        Dim oMullAssemblyInstructions As New CommonLibrary.MultilevelBomInstructionList
        Dim dL_LengthSpreadMullFiller As Single = 0
        ' Each Ladder end cap and filler block is narrowed by twice this value, so a 3.5 rip width
        ' gives 3.5 - 1.5 = 2.0.
        Dim dL_HorizontalSpacerBlocks_Height As Single = 0.75
        Dim sMullType As String = oMull.MullType.ToString()
        Dim oSMG As SubMullGroup = GetSMGFromWindow(Common.Windows(0))
        Dim dQty_MullStockNeeded As Single = 0
        Dim dQty_HorizontalSpacerBlockSides As Single = 0
        ' The Jamb Depth answer of the wrapping, as text; Frac2Num turns it into the number used
        ' for inswing door and full interior casing thicknesses.
        Dim sOptionNameFromFrameThickness As String = GetQuestionCurrentBackEndValue(Common.Windows(0).ParentWrapping, "Casing-Jambs-Trim", "Jamb Depth", True, "")
        Dim dL_FrameThickness As Single = Frac2Num(sOptionNameFromFrameThickness)
        Dim sSelBldgFloorSill As String = GetQuestionCurrentBackEndValue(Common.Windows(0).ParentWrapping, "Casing-Jambs-Trim", "Floor Sill on Bottommost Window(s)", True, "")
        ' These two flags become True if any window of the sub mull group has a 2 1/8" or 2 1/4"
        ' frame thickness, or has a floor sill while the building floor sill answer names that
        ' size. They are read only in the full interior casing branch, joined by Or.
        Dim bThinMattingWinWithSell As Boolean = False
        Dim bVinylWinWithSell As Boolean = False

        For Each oWin As AWindow In oSMG.WIDs
            Dim sOptionFrameThicknessVal As String = GetQuestionCurrentBackEndValue(oWin, "Unit", "Frame Thickness", True, "")
            Dim bWinWithFloorSill As Boolean = CC_IsWindowWithFloorSill(oWin)

            ' Because of the ElseIf, a window that matches the 2 1/8" test does not also set the 2
            ' 1/4" flag. The flags are never reset to False, so one matching window is enough.
            If (sOptionFrameThicknessVal = "2 1/8""" Or (bWinWithFloorSill And (sSelBldgFloorSill.Contains("2 1/8""")))) Then
                bThinMattingWinWithSell = True
            ElseIf (sOptionFrameThicknessVal = "2 1/4""" Or (bWinWithFloorSill And (sSelBldgFloorSill.Contains("2 1/4""")))) Then
                bVinylWinWithSell = True
            End If
        Next

        '== VIVANTE VLX
        If sSeriesName.Contains("Vivante") Then
            Exit Sub
        End If

        ' Everything below runs only when CC_IsUserOnDevServer returns True for the first window;
        ' otherwise no spread-mull parts are added.
        If CC_IsUserOnDevServer(Common.Windows(0)) = False Then
            Exit Sub
        End If

        ' The counter is appended to the Field Mull Wood/Metal instruction name on every part of a
        ' field mull.
        iMullCounter = BOM_GetLooseMullCounter(oSMG, oMull)

        If sMullBackendOption = "Spread Mull" Then
            bMulls = True
        End If

        ' bMulls starts True and is only ever set to True, so this block runs whenever neither
        ' early exit was taken.
        If bMulls Then

            'Dim a special Calculation to work around how the mull option isn't relative to mull orientation.
            'Actually, some pieces work off of relative values. Some like the mull option work absolutely.
            Select Case oMull.MullOrientation

                ' Orientation 1 is horizontal: the rip width comes from the mull height and the
                ' cut length from its width, and the windows below and above are read. Any
                ' orientation other than 0 or 1 leaves both allowances at 0 and the window list
                ' empty.
                Case 1 'Horizontal mull

                    dL_HeightMullStockRipAllowance = oMull.Height
                    dL_ThicknessMullStockRipAllowance = oMull.Width

                    oWindows.AddRange(oMull.BottomWindows)
                    oWindows.AddRange(oMull.TopWindows)

                ' Vertical mulls swap the two dimensions and read the left and right windows.
                Case 0 'Vertical mull

                    dL_HeightMullStockRipAllowance = oMull.Width
                    dL_ThicknessMullStockRipAllowance = oMull.Height

                    oWindows.AddRange(oMull.LeftWindows)
                    oWindows.AddRange(oMull.RightWindows)

            End Select

            ' The part thickness carries over from the previous window when a window matches no
            ' case below, and the parts use the deepest value that any window set. If no
            ' window sets it, the value stays 0.
            For Each win As AWindow In oWindows

                Dim sUnitProductName As String

                Dim sUnitModel As String
                Dim sOperation As String
                Dim bIsUnitComplementaryProduct As Boolean

                ' Model, product name, operation and complementary status select this window's
                ' thickness below.
                sUnitModel = GetQuestionCurrentBackEndValue(win, "Unit", "Model", True, "")
                sUnitProductName = CustomString("ReturnWindowProductName", Nothing, win)
                sOperation = GetQuestionCurrentBackEndValue(win, "Unit", "Operation", True, "")
                bIsUnitComplementaryProduct = CC_IsComplementaryProducts(win)

                'PK-3198 Milenix Interior Mull doesn't need additional stock under single/double height mulls
                'Verify if interior mull is applied
                If sSeriesName = "VistaLuxe Collection" And Not bIsUnitComplementaryProduct Then
                    ' For VistaLuxe Collection, the first window that is not a complementary
                    ' product decides the thickness and ends the loop. The thickness is 3.0 by
                    ' default, or the frame thickness minus 0.0625 when this mull's interior
                    ' casing info starts with "Full".
                    dL_PartThickness = 3.0#

                    'get type
                    Dim dict As Dictionary(Of Mull, CommonConstants.MilenixInteriorMullCasingInfo) = GetInteriorMullCasingInfo(oSMG)
                    ' A mull with no entry in the dictionary keeps None, so it takes the 3.0
                    ' thickness.
                    Dim mullInteriorCasingInfoValue As CommonConstants.MilenixInteriorMullCasingInfo = CommonConstants.MilenixInteriorMullCasingInfo.None
                    If dict.ContainsKey(oMull) Then
                        mullInteriorCasingInfoValue = dict.Item(oMull)
                    End If
                    'check mull type of current mull 
                    If mullInteriorCasingInfoValue.ToString().StartsWith("Full") Then
                        ' The interior width is chosen from the frame thickness in one-inch bands;
                        ' the table used with the thin or vinyl frame flags is 0.375 higher than
                        ' the other.
                        Dim dL_WidthAdjust_interior As Single = 4.5625
                        Dim dWidth As Single = dL_FrameThickness
                        ' Example: a 6.5625 frame gives dWidth 6.25, which falls in the second
                        ' band of either table: 5.9375 with the flags, 5.5625 without.
                        dWidth = dWidth - 0.3125
                        If bThinMattingWinWithSell Or bVinylWinWithSell Then
                            Select Case dWidth
                                Case Is < 5.9375
                                    dL_WidthAdjust_interior = 4.9375
                                Case Is < 6.9375
                                    dL_WidthAdjust_interior = 5.9375

                                Case Else
                                    dL_WidthAdjust_interior = 6.9375
                            End Select
                        Else
                            Select Case dWidth
                                Case Is < 5.5625
                                    dL_WidthAdjust_interior = 4.5625
                                Case Is < 6.5625
                                    dL_WidthAdjust_interior = 5.5625

                                Case Else
                                    dL_WidthAdjust_interior = 6.5625
                            End Select
                        End If
                        ' Example: a 4.5625 jamb depth gives a 4.5 part thickness.
                        dL_PartThickness = dL_FrameThickness - 0.0625
                    End If
                    ' Unlike the other series, this assigns instead of taking the maximum, so it
                    ' replaces any larger value set by earlier complementary windows.
                    dL_WidthAdjust = dL_PartThickness
                    Exit For
                End If

                ' Product names not listed here leave the thickness as it was after the previous
                ' window.
                Select Case sUnitProductName

                    Case "Double Hung", "Sliders"

                        ' Majesta models take 2 more than the other models in both series: 7 or
                        ' 6.5 against 5 or 4.5.
                        If sUnitModel <> "Majesta" Then

                            If sSeriesName = "Ultra Series" Then
                                dL_PartThickness = 5

                            Else
                                dL_PartThickness = 4.5

                            End If

                        ElseIf sUnitModel = "Majesta" Then

                            If sSeriesName = "Ultra Series" Then
                                dL_PartThickness = 7
                            Else
                                dL_PartThickness = 6.5
                            End If

                        End If

                    Case "Casement", "Awnings"

                        ' Crank-out models outside Ultra Series match no branch and keep the
                        ' previous thickness.
                        If sUnitModel <> "EP Crank Out" And sUnitModel <> " XL Crank Out" Then

                            If sSeriesName = "Ultra Series" Then
                                dL_PartThickness = 3.25
                            ElseIf sSeriesName = "VistaLuxe Collection" Then
                                dL_PartThickness = 3
                            Else
                                dL_PartThickness = 3.4375
                            End If

                        ElseIf sUnitModel = "EP Crank Out" Or sUnitModel = " XL Crank Out" Then

                            If sSeriesName = "Ultra Series" Then
                                dL_PartThickness = 3.75
                            End If

                        End If

                    Case "Exterior Swinging Door", "Commercial Swinging Door"

                        ' Inswing doors follow the jamb depth less 0.0625. Operations other than
                        ' Inswing or Outswing keep the previous thickness.
                        If sOperation = "Inswing" Then
                            dL_PartThickness = dL_FrameThickness - 0.0625
                        ElseIf sOperation = "Outswing" Then
                            If sSeriesName = "Ultra Series" Then
                                dL_PartThickness = 4.5
                            Else
                                dL_PartThickness = 5
                            End If
                        End If

                End Select

                'To work around relative stuff?  When you rotate the mull in vsa, but it changes what defines what as relative changing your mull option uselessly.
                If dL_PartThickness > dL_WidthAdjust Then
                    ' Keeps the largest thickness seen, so a 4.5 double hung beside a 3.4375
                    ' casement gives 4.5 in either order.
                    dL_WidthAdjust = dL_PartThickness
                End If

            Next
            ' From here on dL_PartThickness is the largest value found, or the VistaLuxe value; it
            ' is 0 if no window set it.
            dL_PartThickness = dL_WidthAdjust

            'Get widths.
            Dim dL_LengthOfParts As Single = 0
            Dim dQty_MullPosts As Single

            ' Example: a horizontal mull 48 wide gives a cut length of 47.937.
            dL_LengthOfParts = dL_ThicknessMullStockRipAllowance - 0.063  '(L=3.937 (Width=3.5 + 1 Rip Cut +0.063 allowance for gage)

            ' Filler block count: 47.937 gives (47.937 - 1.5) / 12 - 1, about 2.87, before
            ' rounding below. Cut lengths of 13.5 or less give zero or less.
            dQty_MullPosts = (dL_LengthOfParts - 1.5) / 12 - 1
            'variable for ladder/solid option
            Dim sMullPostsMullType As String = ""
            Dim bCheckMullLength As Boolean = False

            ' A rip width over 2 gives the Ladder build and 2 or less the Solid build: 3.5 is
            ' Ladder, 1.5 is Solid.
            If dL_HeightMullStockRipAllowance <= 2 Then
                bCheckMullLength = False
            Else
                bCheckMullLength = True
            End If

            If bCheckMullLength = True Then
                sMullPostsMullType = "Ladder"
            Else
                sMullPostsMullType = "Solid"
            End If

            ' Solid adds one part. Ladder adds four parts in order: end caps, filler blocks,
            ' spacer blocks and sides.
            Select Case sMullPostsMullType

                Case "Blocks" 'no longer used as of 3/13/2014 vinyl has blocks and end cap

                Case "Solid"

                    sPartNumber_Sub = "S4S"
                    sDescriptorMBSub = "Solid Spread Mull"
                    sParentPartNumber = "Mull Post"
                    dQty_MullStockNeeded = 1
                    ' Species, width, thickness and cut length describe the single solid post cut
                    ' from S4S stock.
                    oMullAssemblyInstructions.Add(New MultilevelBomInstruction("Species", "Pine"))
                    oMullAssemblyInstructions.Add(New MultilevelBomInstruction("Part Width", dL_HeightMullStockRipAllowance))
                    oMullAssemblyInstructions.Add(New MultilevelBomInstruction("Part Thickness", dL_PartThickness))
                    oMullAssemblyInstructions.Add(New MultilevelBomInstruction("Cut Length", dL_LengthOfParts))

                    ' Field mulls get an extra instruction, named with the loose mull counter and
                    ' set to True.
                    If sMullType = "FieldMull" Then
                        oMullAssemblyInstructions.Add(New MultilevelBomInstruction("Field Mull Wood/Metal " & iMullCounter, "True"))
                    End If

                    ' Looked up by part number S4S under the Mull Post parent, with a quantity of
                    ' 1.
                    CreatePartByLookup(oMullAssembly, _
                            "Wood Part", _
                            sPartNumber_Sub, _
                            sPartNumber_Sub, _
                            sDescriptorMBSub, _
                            dQty_MullStockNeeded, _
                            "", _
                            sParentPartNumber, _
                            "", _
                            oMullAssemblyInstructions, _
                            Nothing)

                ' The same instruction list is kept across all four parts and never cleared. Each
                ' later CreatePartByLookup call therefore gets the entries added for the earlier
                ' parts as well as its own.
                Case "Ladder"

                    'fix for WE-769 & we992
                    'WE-769 VistaLuxe 5 1/2" long X width of block for pine spreadmull spacer block
                    'above change made for 5 1/2 to be 6 on 9/17/2014

                    'Added spacer blocks so wood vinyl doesn't get crushed (sandwiched between aluminum capping)
                    'do end cap blocks
                    sPartNumber_Sub = "9824"
                    sDescriptorMBSub = "Spread Mull End Cap Blocks"
                    sParentPartNumber = "Mull Post"
                    dQty_MullStockNeeded = 2

                    ' End caps are cut 0.75 shorter than the part thickness, so 4.5 gives 3.75.
                    dL_LengthSpreadMullFiller = dL_PartThickness - 0.75

                    oMullAssemblyInstructions.Add(New MultilevelBomInstruction("Species", "Pine"))
                    oMullAssemblyInstructions.Add(New MultilevelBomInstruction("Part Width", dL_HeightMullStockRipAllowance - dL_HorizontalSpacerBlocks_Height * 2))
                    oMullAssemblyInstructions.Add(New MultilevelBomInstruction("Cut Length", dL_LengthSpreadMullFiller))

                    If sMullType = "FieldMull" Then
                        oMullAssemblyInstructions.Add(New MultilevelBomInstruction("Field Mull Wood/Metal " & iMullCounter, "True"))
                    End If

                    CreatePartByLookup(oMullAssembly, _
                            "Wood Part", _
                            sPartNumber_Sub, _
                            sPartNumber_Sub, _
                            sDescriptorMBSub, _
                            dQty_MullStockNeeded, _
                            "", _
                            sParentPartNumber, _
                            "", _
                            oMullAssemblyInstructions, _
                            Nothing)

                    'next part
                    sPartNumber_Sub = "9824"
                    sDescriptorMBSub = "Spread Mull Filler Blocks"
                    sParentPartNumber = "Mull Post"
                    ' The filler count comes from the mull post estimate above, rounded by
                    ' MathHelpers.Round with 1 and RoundDirection.Up.
                    dQty_MullStockNeeded = MathHelpers.Round(dQty_MullPosts, 1, GeneralMath.RoundDirection.Up)
                    oMullAssemblyInstructions.Add(New MultilevelBomInstruction("Species", "Pine"))
                    oMullAssemblyInstructions.Add(New MultilevelBomInstruction("Part Width", dL_HeightMullStockRipAllowance - dL_HorizontalSpacerBlocks_Height * 2))
                    ' Filler blocks use the full part thickness as their cut length, 0.75 more
                    ' than the end caps.
                    oMullAssemblyInstructions.Add(New MultilevelBomInstruction("Cut Length", dL_PartThickness))
                    If sMullType = "FieldMull" Then
                        oMullAssemblyInstructions.Add(New MultilevelBomInstruction("Field Mull Wood/Metal " & iMullCounter, "True"))
                    End If
                    CreatePartByLookup(oMullAssembly, _
                            "Wood Part", _
                            sPartNumber_Sub, _
                            sPartNumber_Sub, _
                            sDescriptorMBSub, _
                            dQty_MullStockNeeded, _
                            "", _
                            sParentPartNumber, _
                            "", _
                            oMullAssemblyInstructions, _
                            Nothing)

                    'next part
                    sPartNumber_Sub = "9824"
                    sDescriptorMBSub = "Spread Mull Spacer Blocks"
                    sParentPartNumber = "Mull Post"
                    dQty_MullStockNeeded = 2

                    oMullAssemblyInstructions.Add(New MultilevelBomInstruction("Species", "Pine"))
                    ' Spacer blocks are 0.25 narrower than the rip width, so 3.5 gives 3.25. Their
                    ' cut length is a fixed 6, passed as text.
                    oMullAssemblyInstructions.Add(New MultilevelBomInstruction("Part Width", dL_HeightMullStockRipAllowance - 0.25))
                    oMullAssemblyInstructions.Add(New MultilevelBomInstruction("Cut Length", "6"))

                    If sMullType = "FieldMull" Then
                        oMullAssemblyInstructions.Add(New MultilevelBomInstruction("Field Mull Wood/Metal " & iMullCounter, "True"))
                    End If

                    CreatePartByLookup(oMullAssembly, _
                            "Wood Part", _
                            sPartNumber_Sub, _
                            sPartNumber_Sub, _
                            sDescriptorMBSub, _
                            dQty_MullStockNeeded, _
                            "", _
                            sParentPartNumber, _
                            "", _
                            oMullAssemblyInstructions, _
                            Nothing)

                    'next part
                    sPartNumber_Sub = "9828"

                    sDescriptorMBSub = "Spread Mull Sides"
                    sParentPartNumber = "Mull Post"
                    dQty_MullStockNeeded = 2

                    oMullAssemblyInstructions.Add(New MultilevelBomInstruction("Species", "Pine"))
                    ' Sides swap the roles: the part thickness is their width, they run the full
                    ' cut length, and there are two per mull.
                    oMullAssemblyInstructions.Add(New MultilevelBomInstruction("Part Width", dL_PartThickness))
                    oMullAssemblyInstructions.Add(New MultilevelBomInstruction("Cut Length", dL_LengthOfParts))

                    If sMullType = "FieldMull" Then
                        oMullAssemblyInstructions.Add(New MultilevelBomInstruction("Field Mull Wood/Metal " & iMullCounter, "True"))
                    End If

                    CreatePartByLookup(oMullAssembly, _
                            "Wood Part", _
                            sPartNumber_Sub, _
                            sPartNumber_Sub, _
                            sDescriptorMBSub, _
                            dQty_MullStockNeeded, _
                            "", _
                            sParentPartNumber, _
                            "", _
                            oMullAssemblyInstructions, _
                            Nothing)

            End Select

        End If

    End Sub

#End Region

    ''' <summary>
    ''' Adds two ADA sill mull covers, shipped loose, for a mull whose type is not 0. This happens
    ''' only when the sill answers name ADA and the topmost windows on both sides are doors or
    ''' floor-sill windows.
    ''' </summary>
    Private Sub WoodMullComponentGeoBom_CreateMiscParts(ByVal Common As WeltaRia.AVSACommon, _
                                                        ByVal oMull As WeltaRia.Mull, _
                                                        ByRef oParentMullAssembly As TormeVex.MultilevelBom, _
                                                        ByRef oMullAssembly As TormeVex.MultilevelBom)
        'Purpose : This sub is specific to a mull and a multilevel bom.  Suitable for beta.

        If Not oMull.MullType = 0 Then

            Dim oMullAssemblyInstructions As New CommonLibrary.MultilevelBomInstructionList

            Dim sParentPartNumber As String = ""
            Dim sDescriptorMBSub As String = ""
            Dim sPartNumber As String = ""

            ' Both sill answers come from the first window's wrapping; either one containing ADA
            ' can start the check below.
            Dim sVinylDoorSill As String = GetQuestionCurrentBackEndValue(Common.Windows(0).ParentWrapping, "Casing-Jambs-Trim", "Door Sill", True, "")
            Dim sSelBldgFloorSill As String = GetQuestionCurrentBackEndValue(Common.Windows(0).ParentWrapping, "Casing-Jambs-Trim", "Floor Sill on Bottommost Window(s)", True, "")

            ' The two groups are joined by Or: the door sill route needs a vertical mull of type
            ' 2, while the floor sill route needs only a positive mull width.
            If (oMull.MullOrientation = 0 AndAlso _
                oMull.MullType = 2 AndAlso _
                sVinylDoorSill.Contains("ADA")) Or _
                (sSelBldgFloorSill.Contains("ADA") AndAlso _
                 oMull.Width > 0) Then  'avoid exception for vertical mulls with no width

                Dim winL As AWindow = Nothing
                Dim winR As AWindow = Nothing

                'get topmost windows on both vert jamb sides
                For Each win As AWindow In oMull.LeftWindows
                    ' Topmost means smallest StartY. On a tie the earlier window in the list is
                    ' kept, because only a strictly smaller value replaces it.
                    If (winL Is Nothing) OrElse (win.StartY < winL.StartY) Then
                        winL = win
                    End If
                Next

                For Each win As AWindow In oMull.RightWindows
                    If (winR Is Nothing) OrElse (win.StartY < winR.StartY) Then
                        winR = win
                    End If
                Next

                'see if these topmost windows on both jambs are both doors or floor sills
                If Not winL Is Nothing AndAlso Not winR Is Nothing AndAlso SinglesAreEqual(winL.StartY, winR.StartY) Then
                    ' Both sides must have a window, and both must start at the same height,
                    ' compared with SinglesAreEqual instead of =.
                    Dim bWinLIsDoorOrFloorSill As Boolean = CC_IsDoor(winL) Or CC_IsWindowWithFloorSill(winL)
                    Dim bWinRIsDoorOrFloorSill As Boolean = CC_IsDoor(winR) Or CC_IsWindowWithFloorSill(winR)

                    'THIS SUB IS SPECIFIC TO VINYL BC THEY NO LONGER HAVE ADA MULL COVERS IF VINYL DOOR SILL CHANGES, CALC CAN BE REUSED WITH NEW PNs
                    If bWinLIsDoorOrFloorSill And bWinRIsDoorOrFloorSill Then
                        sParentPartNumber = "ADA Sill Mull Cover"
                        sDescriptorMBSub = sParentPartNumber
                        ' If neither answer names a thermal break option below, the part number
                        ' stays empty and the descriptor stays the plain parent name.
                        sPartNumber = ""

                        'Quantity of 2
                        '1.5T X 3.625W X 36" L (5177790)
                        '1.5T X 5.5W X 36" L (5178950)

                        If sVinylDoorSill.Contains("w/ Thermal Break") Or sSelBldgFloorSill.Contains("w/ Thermal Break") Then
                            ' The w/ test runs first; "w/o Thermal Break" does not contain "w/
                            ' Thermal Break", so the two branches cannot both match one answer.
                            sDescriptorMBSub = "Thermal ADA Sill Mull Cover"
                            sPartNumber = "5177790"
                        ElseIf sVinylDoorSill.Contains("w/o Thermal Break") Or sSelBldgFloorSill.Contains("w/o Thermal Break") Then
                            sDescriptorMBSub = "Non-Thermal ADA Sill Mull Cover"
                            sPartNumber = "5178950"
                        End If

                        ' These instructions mark the covers as field mull hardware that ships
                        ' loose.
                        oMullAssemblyInstructions.Add(New MultilevelBomInstruction("Field Mull Hardware", "True"))
                        oMullAssemblyInstructions.Add(New MultilevelBomInstruction("Ship Loose", "Yes"))

                        ' Looked up as Hardware under BHDDR with the selected part number,
                        ' quantity 2, under the ADA Sill Mull Cover parent.
                        CreatePartByLookup(oMullAssembly, _
                                            "Hardware", _
                                            "BHDDR", _
                                            sPartNumber, _
                                            sDescriptorMBSub, _
                                            2, _
                                            "", _
                                            sParentPartNumber, _
                                            "", _
                                            oMullAssemblyInstructions, _
                                            Nothing)
                    End If

                End If 'winL is found; winR is found; winL.StartY = winR.StartY
            End If 'oMull.MullOrientation = 0; oMull.MullType = 2; door sill contains "ADA"

        End If 'oMull.MullType <> 0
    End Sub

#End Region

#End Region

End Class
