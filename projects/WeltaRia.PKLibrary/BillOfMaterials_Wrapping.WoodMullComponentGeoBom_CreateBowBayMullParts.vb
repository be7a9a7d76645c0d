' Builds the mull parts for a bow or bay unit and adds them to the mull assembly: an interior mull
' cover, exterior mull cover pieces, filler or block parts and, for Classic Series bays, a PVC
' exterior cover. The choice depends on the first window's series name, on whether it is a
' casement bow, casement bay or double-hung bay, and on the deflection angle of its window set.
' One private method works in three stages in a fixed order. It reads the frame species and finish
' data once, then looks up part numbers, cut lengths, widths and quantities in nested Select Case
' tables keyed on unit type, angle and series. Last, it builds each MultilevelBomPart, attaches
' instructions through AddNewPartInstruction and appends the part to oMullAssembly.Parts. The part
' number, length, thickness and quantity variables are shared by every stage and reassigned before
' each part, so a stage that does not set one of them inherits the value left by the stage before.
Imports WeltaRia
Imports ZALDETIA.Interface
Imports TormeVex

Partial Public Class BillOfMaterials_Wrapping
    Inherits VSAPKLibrary

#Region " Full Frame Components "
#Region " Component Bom Sections"

    ''' <summary>
    ''' From its inputs the method reads only Common.Windows item 0, oMull.Height and
    ''' oMull.MullOrientation, and every part it creates goes into oMullAssembly. Nearly every cut
    ''' length is oMull.Height plus or minus a fixed allowance for the series and part; for example,
    ''' a mull 60 high gives a 57.5 Heritage or Classic casement interior cover.
    ''' </summary>
    Private Sub WoodMullComponentGeoBom_CreateBowBayMullParts(ByVal Common As AVSACommon, _
                                                              ByVal oMull As Mull, _
                                                              ByRef oParentMullAssembly As MultilevelBom, _
                                                              ByRef oMullAssembly As MultilevelBom)

        ' The three unit-type flags all come from the first window only. Every later branch tests
        ' them in the order casement bay, then casement bow, then double-hung bay, so that order
        ' decides which table applies if more than one flag is set.
        Dim bIsCSBow As Boolean = CC_IsCasementBow(Common.Windows.Item(0))
        Dim bIsCSBay As Boolean = CC_IsCasementBay(Common.Windows.Item(0))
        Dim bIsDHBay As Boolean = CC_IsDoubleHungBay(Common.Windows.Item(0))

        Dim oPart
        Dim FrameSpeciesFinishColorStructureExterior As CSSharedFunctions.MilenixSpeciesFinishColorInfo
        Dim FrameSpeciesFinishColorStructureInterior As CSSharedFunctions.MilenixSpeciesFinishColorInfo
        ' dAngle is a Single, and each Select Case below compares it exactly against 30, 45 or 90.
        ' Any other value, including a value near one of those, matches no case and leaves the
        ' defaults set before that table.
        Dim dAngle As Single = CommonConstants.BB_GetAngleofDeflection(Common.Windows.Item(0).ParentWindowset, False)
        Dim dCoverLength As Single
        Dim dMullHeight As Single
        Dim dCoverThickness As Single
        Dim dPartQty As Integer
        ' The angle text is built once and appended to the interior and exterior cover
        ' descriptions. It is the Num2Frac text of the angle followed by " Degree ", then "Bow"
        ' for a casement bow, or "Bay" for either bay type.
        Dim sObsListInt As String = CommonConstants.Num2Frac(dAngle) & " Degree "
        If bIsCSBow Then
            sObsListInt &= "Bow"
        End If
        If bIsCSBay Or bIsDHBay Then
            sObsListInt &= "Bay"
        End If

        ' Both structures are read once and feed the exterior colour, finish, code and species
        ' values below. The interior structure is used only for its species.
        FrameSpeciesFinishColorStructureInterior = GetSpeciesFinishColorDescription(Common.Windows.Item(0), "Frame", "Interior", True)
        FrameSpeciesFinishColorStructureExterior = GetSpeciesFinishColorDescription(Common.Windows.Item(0), "Frame", "Exterior", True)

        Dim FinishTypeAbbreviationExt As String
        Dim ColorExt As String
        Dim FinishTypeCodeExt As String
        Dim FinishColorExtWood As String
        ' FinishColorExt holds the exterior Color for Ultra and Classic Series and is replaced by
        ' ColorFinish for every other series. Only the aluminium, coil stock and PVC parts use
        ' FinishColorExt; wood parts use FinishColorExtWood instead.
        Dim FinishColorExt As String = FrameSpeciesFinishColorStructureExterior.Color
        Dim SpeciesExt As String
        Dim FinishExt As String
        Dim FinishColorInt As String
        Dim SpeciesInt As String
        Dim sTmpPartWidth As String
        Dim sTmpPartNumber As String
        Dim sSeriesName As String = Common.Windows(0).SeriesName
        If (sSeriesName <> "Ultra Series") And (sSeriesName <> "Classic Series") Then
            FinishColorExt = FrameSpeciesFinishColorStructureExterior.ColorFinish
        End If
        FinishExt = FrameSpeciesFinishColorStructureExterior.Finish
        ColorExt = FrameSpeciesFinishColorStructureExterior.ColorCode
        FinishTypeAbbreviationExt = FrameSpeciesFinishColorStructureExterior.ColorAbbreviation
        FinishTypeCodeExt = FrameSpeciesFinishColorStructureExterior.Color_QA
        SpeciesInt = FrameSpeciesFinishColorStructureInterior.Species
        SpeciesExt = FrameSpeciesFinishColorStructureExterior.Species
        ' These two values come from fresh GetSpeciesFinishColorDescription calls with the same
        ' arguments as the structures above, and only their ColorFinish is kept. FinishColorInt
        ' colours the interior cover, and FinishColorExtWood colours the Heritage wood exterior
        ' covers.
        FinishColorExtWood = GetSpeciesFinishColorDescription(Common.Windows.Item(0), "Frame", "Exterior", True).ColorFinish
        FinishColorInt = GetSpeciesFinishColorDescription(Common.Windows.Item(0), "Frame", "Interior", True).ColorFinish

        'Code to deal with the mull cover configuration
        'Now grab the part numbers and part widths
        'That is really the only difference... so lets set those variables first
        dCoverThickness = 0
        ' Starting values for the interior cover lookup: zero length and thickness and an empty
        ' part number. They stay in place when the unit type, angle or series matches no case
        ' below.
        dCoverLength = 0
        sTmpPartNumber = ""
        dMullHeight = oMull.Height
        Dim sPartClass As String
        ' Interior cover table for a casement bay, keyed first on angle and then on series.
        ' Heritage and Classic share each profile and take 2.5 off the height; Ultra has its own
        ' profile and takes 2.875 off.
        If bIsCSBay Then
            Select Case dAngle
                Case 30
                    Select Case sSeriesName
                        Case "Heritage Series", "Classic Series"
                            sTmpPartNumber = "4080"
                            dCoverThickness = 2.052
                            dCoverLength = oMull.Height - 2.5
                        Case "Ultra Series"
                            sTmpPartNumber = "4108"
                            dCoverThickness = 2.173
                            dCoverLength = oMull.Height - 2.875
                    End Select

                Case 45
                    Select Case sSeriesName
                        Case "Heritage Series", "Classic Series"
                            sTmpPartNumber = "4082"
                            dCoverThickness = 1.962
                            dCoverLength = oMull.Height - 2.5
                        Case "Ultra Series"
                            sTmpPartNumber = "4109"
                            dCoverThickness = 2.079
                            dCoverLength = oMull.Height - 2.875
                    End Select

                Case 90
                    Select Case sSeriesName
                        Case "Heritage Series", "Classic Series"
                            sTmpPartNumber = "4084"
                            dCoverThickness = 1.062
                            dCoverLength = oMull.Height - 2.5
                        Case "Ultra Series"
                            sTmpPartNumber = "4110"
                            dCoverThickness = 1.125
                            dCoverLength = oMull.Height - 2.875
                    End Select
            End Select
        ElseIf bIsCSBow Then
            ' A casement bow has a single interior cover profile per series, whatever the angle.
            ' Any series other than Heritage, Classic or Ultra leaves the empty defaults.
            Select Case sSeriesName
                Case "Heritage Series", "Classic Series"
                    sTmpPartNumber = "4078"
                    dCoverThickness = 1.506
                    dCoverLength = oMull.Height - 2.5
                Case "Ultra Series"
                    sTmpPartNumber = "4107"
                    dCoverThickness = 2.241
                    dCoverLength = oMull.Height - 2.875
            End Select
        ElseIf bIsDHBay Then
            ' A double-hung bay uses one interior cover profile for every series and angle, cut
            ' 1.265625 shorter than the mull, so a mull 60 high gives 58.734375.
            sTmpPartNumber = "4338"
            dCoverThickness = 1.448
            dCoverLength = oMull.Height - 1.265625
        End If

        ' The thickness goes to GeneralMath.Round with a step of 0.015625 (1/64) and Nearest
        ' direction, and the result is what the Part Width instruction records. Snapping 2.052 to
        ' the nearest 1/64 gives 2.046875, because 2.052 / 0.015625 is about 131.3.
        dCoverThickness = GeneralMath.Round(dCoverThickness, 0.015625F, GeneralMath.RoundDirection.Nearest)
        sTmpPartWidth = CommonConstants.Num2Frac(dCoverThickness) & """"
        ' Unlike the exterior cover, the interior cover is added without checking the part number,
        ' always with quantity 1 and the interior species. The exterior species is marked "-".
        oPart = New MultilevelBomPart(sTmpPartNumber, 1)
        ' The description combines the mull orientation with the angle text, for example the
        ' orientation followed by a 45 degree "Bay" label.
        oPart.Description = "Interior Mull Cover " & oMull.MullOrientation.ToString & " " & sObsListInt
        AddNewPartInstruction(oPart, oMullAssembly, "Profile", sTmpPartNumber)
        AddNewPartInstruction(oPart, oMullAssembly, "Part Type", "Interior Mull Casing")
        ' CStr gives the full decimal length, not a fraction. The cut length is not rounded the
        ' way the thickness is.
        AddNewPartInstruction(oPart, oMullAssembly, "Cut Length", CStr(dCoverLength))
        AddNewPartInstruction(oPart, oMullAssembly, "Part Width", CStr(dCoverThickness))
        AddNewPartInstruction(oPart, oMullAssembly, "Part Class", "Wood Part")
        AddNewPartInstruction(oPart, oMullAssembly, "Color", FinishColorInt)
        AddNewPartInstruction(oPart, oMullAssembly, "Interior Species", SpeciesInt)
        AddNewPartInstruction(oPart, oMullAssembly, "Exterior Species", "-")
        ' The Quantity instruction is a separate string from the quantity passed to the
        ' MultilevelBomPart constructor. Throughout this method the two are kept equal by hand, so
        ' a change to one must be copied to the other.
        AddNewPartInstruction(oPart, oMullAssembly, "Quantity", "1")
        oMullAssembly.Parts.Add(oPart)

        'Now the exterior cover
        sTmpPartNumber = ""
        ' Before the exterior cover lookup, only the part number, thickness and quantity are
        ' reset. dCoverLength still holds the interior cover length, but every branch that sets a
        ' non-empty part number also sets its own length.
        dCoverThickness = 0
        dPartQty = 1
        ' Exterior cover table for a casement bay. Heritage uses wood profiles, cut as two pieces
        ' at 30 and 45 degrees. Classic uses coil stock 6 longer than the mull, with a blank width
        ' per angle. Ultra uses aluminium profiles cut 0.296875 shorter than the mull.
        If bIsCSBay Then
            Select Case dAngle
                Case 30
                    Select Case sSeriesName
                        Case "Heritage Series"
                            sTmpPartNumber = "2016"
                            dCoverLength = oMull.Height - 1.078125
                            dPartQty = 2
                        Case "Classic Series"
                            ' Coil stock is the only exterior cover that sets a thickness, and the
                            ' Part Width instruction below is written only when the thickness is
                            ' above zero. For a mull 60 high, the coil stock piece is cut at 66.
                            sTmpPartNumber = "CoilStock"
                            dCoverThickness = 2.01
                            dCoverLength = oMull.Height + 6
                        Case "Ultra Series"
                            sTmpPartNumber = "BU111"
                            dCoverLength = oMull.Height - 0.296875
                    End Select

                Case 45
                    Select Case sSeriesName
                        Case "Heritage Series"
                            sTmpPartNumber = "2014"
                            dCoverLength = oMull.Height - 1.078125
                            dPartQty = 2
                        Case "Classic Series"
                            sTmpPartNumber = "CoilStock"
                            dCoverThickness = 3.106
                            dCoverLength = oMull.Height + 6
                        Case "Ultra Series"
                            sTmpPartNumber = "BU112"
                            dCoverLength = oMull.Height - 0.296875
                    End Select

                Case 90
                    Select Case sSeriesName
                        Case "Heritage Series"
                            ' At 90 degrees Heritage gets one piece cut 1.21875 short, and a
                            ' matching second wood piece is added after the first exterior cover.
                            sTmpPartNumber = "2091"
                            dCoverLength = oMull.Height - 1.21875
                        Case "Classic Series"
                            sTmpPartNumber = "CoilStock"
                            dCoverThickness = 7.5
                            dCoverLength = oMull.Height + 6
                        Case "Ultra Series"
                            sTmpPartNumber = "BU826"
                            dCoverLength = oMull.Height - 0.296875
                    End Select
            End Select
        ElseIf bIsCSBow Then
            ' A casement bow has one exterior cover choice per series and ignores the angle.
            Select Case sSeriesName
                Case "Heritage Series"
                    sTmpPartNumber = "2026"
                    dCoverLength = oMull.Height - 1.21875
                Case "Classic Series"
                    ' Classic bow keeps an empty part number, so the length check below skips the
                    ' exterior cover entirely for that combination.
                    sTmpPartNumber = ""
                Case "Ultra Series"
                    sTmpPartNumber = "BU110"
                    dCoverLength = oMull.Height - 0.296875
            End Select
        ElseIf bIsDHBay Then
            ' A double-hung bay has exterior covers only at 30 and 45 degrees. At 90 or any other
            ' angle the part number stays empty and no exterior cover is added.
            Select Case dAngle
                Case 30
                    Select Case sSeriesName
                        Case "Heritage Series"
                            sTmpPartNumber = "2334"
                            dCoverLength = oMull.Height - 1.359375
                            dPartQty = 2
                        Case "Classic Series"
                            sTmpPartNumber = "CoilStock"
                            dCoverThickness = 3.148
                            dCoverLength = oMull.Height + 6
                        Case "Ultra Series"
                            sTmpPartNumber = "BU303"
                            dCoverLength = oMull.Height - 0.25
                    End Select
                Case 45
                    Select Case sSeriesName
                        Case "Heritage Series"
                            sTmpPartNumber = "2336"
                            dCoverLength = oMull.Height - 1.359375
                            dPartQty = 2
                        Case "Classic Series"
                            sTmpPartNumber = "CoilStock"
                            dCoverThickness = 4.868
                            dCoverLength = oMull.Height + 6
                        Case "Ultra Series"
                            sTmpPartNumber = "BU304"
                            dCoverLength = oMull.Height - 0.25
                    End Select
            End Select

        End If

        ' The exterior cover, and the second exterior piece after it, are created only when a
        ' table above produced a non-empty part number.
        If sTmpPartNumber.Length > 0 Then
            oPart = New MultilevelBomPart(sTmpPartNumber, dPartQty)
            oPart.Description = "Mull Cover Exterior " & oMull.MullOrientation.ToString & " " & sObsListInt
            AddNewPartInstruction(oPart, oMullAssembly, "Profile", sTmpPartNumber)
            ' The Quantity instruction uses dPartQty, which is 2 for the Heritage two-piece cases
            ' and 1 everywhere else at this point.
            AddNewPartInstruction(oPart, oMullAssembly, "Quantity", CStr(dPartQty))
            AddNewPartInstruction(oPart, oMullAssembly, "Part Type", "Exterior Mull Cover")
            AddNewPartInstruction(oPart, oMullAssembly, "Cut Length", CStr(dCoverLength))
            ' Part Width is recorded only for the Classic coil stock entries, the only ones that
            ' set a thickness here.
            If dCoverThickness > 0 Then
                AddNewPartInstruction(oPart, oMullAssembly, "Part Width", CStr(dCoverThickness))
            End If
            ' Ultra and Classic exterior covers get the full exterior colour set (colour, finish,
            ' colour code, abbreviation and Color_QA). In the shown tables every Classic exterior
            ' part number is CoilStock and every Ultra one is an aluminium profile, so Classic
            ' always ends up with the "Coil Stock" class.
            If (sSeriesName = "Ultra Series") Or (sSeriesName = "Classic Series") Then
                sPartClass = "Aluminum Extrusion"
                If sTmpPartNumber = "CoilStock" Then
                    sPartClass = "Coil Stock"
                    ' Only coil stock gets FinishColorExt appended to its description. For Classic
                    ' this is the plain Color value chosen earlier.
                    oPart.Description &= " " & FinishColorExt
                End If

                AddNewPartInstruction(oPart, oMullAssembly, "Part Class", sPartClass)
                AddNewPartInstruction(oPart, oMullAssembly, "Color", FinishColorExt)
                AddNewPartInstruction(oPart, oMullAssembly, "Finish Type", FinishExt)
                AddNewPartInstruction(oPart, oMullAssembly, "Milenix Color Code", ColorExt)
                AddNewPartInstruction(oPart, oMullAssembly, "Color Abbreviation", FinishTypeAbbreviationExt)
                AddNewPartInstruction(oPart, oMullAssembly, "Color_QA", FinishTypeCodeExt)
            Else
                ' Every other series gets a wood exterior cover, with FinishColorExtWood as its
                ' colour and the exterior species. The interior species is marked "-".
                AddNewPartInstruction(oPart, oMullAssembly, "Part Class", "Wood Part")
                AddNewPartInstruction(oPart, oMullAssembly, "Color", FinishColorExtWood)
                AddNewPartInstruction(oPart, oMullAssembly, "Interior Species", "-")
                AddNewPartInstruction(oPart, oMullAssembly, "Exterior Species", SpeciesExt)
            End If
            oMullAssembly.Parts.Add(oPart)

            ' A second exterior piece exists only for a 90 degree casement bay. It is reached only
            ' inside the non-empty part number block, which both of these combinations always
            ' satisfy.
            If (sSeriesName = "Ultra Series") And bIsCSBay And dAngle = 90 Then
                ' Ultra 90 degree bays get two BU832 aluminium pieces, each cut 0.296875 shorter
                ' than the mull, with the same exterior colour set as the first cover.
                sTmpPartNumber = "BU832"
                dCoverLength = oMull.Height - 0.296875
                dPartQty = 2
                'Add the second part
                oPart = New MultilevelBomPart(sTmpPartNumber, dPartQty)
                ' No space is inserted between "2nd PC" and the orientation text, so the two run
                ' together in the description.
                oPart.Description = "Mull Cover Exterior 2nd PC" & oMull.MullOrientation.ToString & " " & sObsListInt
                AddNewPartInstruction(oPart, oMullAssembly, "Profile", sTmpPartNumber)
                AddNewPartInstruction(oPart, oMullAssembly, "Quantity", CStr(dPartQty))
                AddNewPartInstruction(oPart, oMullAssembly, "Part Type", "Exterior Mull Cover")
                AddNewPartInstruction(oPart, oMullAssembly, "Cut Length", CStr(dCoverLength))
                AddNewPartInstruction(oPart, oMullAssembly, "Part Class", "Aluminum Extrusion")
                AddNewPartInstruction(oPart, oMullAssembly, "Color", FinishColorExt)
                AddNewPartInstruction(oPart, oMullAssembly, "Finish Type", FinishExt)
                AddNewPartInstruction(oPart, oMullAssembly, "Milenix Color Code", ColorExt)
                AddNewPartInstruction(oPart, oMullAssembly, "Color Abbreviation", FinishTypeAbbreviationExt)
                AddNewPartInstruction(oPart, oMullAssembly, "Color_QA", FinishTypeCodeExt)
                oMullAssembly.Parts.Add(oPart)
            ElseIf (sSeriesName = "Heritage Series") And bIsCSBay And dAngle = 90 Then
                ' Heritage 90 degree bays get one wood piece cut 1.21875 shorter than the mull. It
                ' matches the length of the first 90 degree Heritage piece, 2091.
                sTmpPartNumber = "2092"
                dPartQty = 1
                dCoverLength = oMull.Height - 1.21875
                'Add the second part
                oPart = New MultilevelBomPart(sTmpPartNumber, dPartQty)
                oPart.Description = "Mull Cover Exterior " & oMull.MullOrientation.ToString & " " & sObsListInt
                AddNewPartInstruction(oPart, oMullAssembly, "Profile", sTmpPartNumber)
                AddNewPartInstruction(oPart, oMullAssembly, "Quantity", CStr(dPartQty))
                AddNewPartInstruction(oPart, oMullAssembly, "Part Type", "Exterior Mull Cover")
                AddNewPartInstruction(oPart, oMullAssembly, "Cut Length", CStr(dCoverLength))
                AddNewPartInstruction(oPart, oMullAssembly, "Part Class", "Wood Part")
                AddNewPartInstruction(oPart, oMullAssembly, "Color", FinishColorExtWood)
                AddNewPartInstruction(oPart, oMullAssembly, "Interior Species", "-")
                AddNewPartInstruction(oPart, oMullAssembly, "Exterior Species", SpeciesExt)
                oMullAssembly.Parts.Add(oPart)
            End If
        End If

        'Next are the stiffeners, if any!
        If (sSeriesName = "Ultra Series") And bIsCSBow Then
            ' Filler stage: this If / ElseIf chain adds parts from at most one branch, checked in
            ' order. Ultra casement bows get pine blocks 1.25 long, with a count that grows with
            ' mull height.
            dCoverLength = 1.25
            sTmpPartNumber = "2100"
            ' The count is one block per started 8 of height beyond the first 4, plus one. A mull
            ' 60 high gives Ceiling(56 / 8) + 1 = 8 blocks; 61 high gives Ceiling(57 / 8) + 1 = 9;
            ' any height of 4 or less gives 1.
            dPartQty = CInt(Math.Ceiling((oMull.Height - 4) / 8) + 1)
            oPart = New MultilevelBomPart(sTmpPartNumber, dPartQty)
            oPart.Description = "Mull Filler Blocks Pine"
            AddNewPartInstruction(oPart, oMullAssembly, "Profile", sTmpPartNumber)
            AddNewPartInstruction(oPart, oMullAssembly, "Part Type", "Mull Filler Block")
            AddNewPartInstruction(oPart, oMullAssembly, "Cut Length", CStr(dCoverLength))
            AddNewPartInstruction(oPart, oMullAssembly, "Part Class", "Wood Part")
            AddNewPartInstruction(oPart, oMullAssembly, "Color", "Unfinished")
            AddNewPartInstruction(oPart, oMullAssembly, "Interior Species", "Pine")
            AddNewPartInstruction(oPart, oMullAssembly, "Exterior Species", "Pine")
            AddNewPartInstruction(oPart, oMullAssembly, "Quantity", CStr(dPartQty))
            oMullAssembly.Parts.Add(oPart)
        ElseIf (sSeriesName = "Heritage Series") And bIsCSBay And (dAngle = 30 Or dAngle = 45) Then
            dCoverLength = 1.25
            sTmpPartNumber = "2020"
            If dAngle = 45 Then sTmpPartNumber = "2018"
            ' For example, a mull 36 high gives Ceiling(32 / 8) + 1 = 5 blocks.
            dPartQty = CInt(Math.Ceiling((oMull.Height - 4) / 8) + 1)
            oPart = New MultilevelBomPart(sTmpPartNumber, dPartQty)
            oPart.Description = "Mull Filler Blocks Pine"
            AddNewPartInstruction(oPart, oMullAssembly, "Profile", sTmpPartNumber)
            AddNewPartInstruction(oPart, oMullAssembly, "Part Type", "Mull Filler")
            AddNewPartInstruction(oPart, oMullAssembly, "Cut Length", CStr(dCoverLength))
            AddNewPartInstruction(oPart, oMullAssembly, "Part Class", "Wood Part")
            AddNewPartInstruction(oPart, oMullAssembly, "Color", "Unfinished")
            AddNewPartInstruction(oPart, oMullAssembly, "Interior Species", "Pine")
            AddNewPartInstruction(oPart, oMullAssembly, "Exterior Species", "Pine")
            AddNewPartInstruction(oPart, oMullAssembly, "Quantity", CStr(dPartQty))

            oMullAssembly.Parts.Add(oPart)
        ElseIf (sSeriesName = "Classic Series") And bIsCSBay And (dAngle = 30 Or dAngle = 45) Then
            dCoverLength = oMull.Height - 0.125
            sTmpPartNumber = "2036"
            If dAngle = 45 Then sTmpPartNumber = "2040"
            ' The quantity 2 is written both here and in the Quantity instruction, independently
            ' of dPartQty.
            oPart = New MultilevelBomPart(sTmpPartNumber, 2)
            oPart.Description = "Mull Filler " & oMull.MullOrientation.ToString & "  Pine"
            AddNewPartInstruction(oPart, oMullAssembly, "Profile", sTmpPartNumber)
            AddNewPartInstruction(oPart, oMullAssembly, "Part Type", "Mull Filler")
            AddNewPartInstruction(oPart, oMullAssembly, "Cut Length", CStr(dCoverLength))
            AddNewPartInstruction(oPart, oMullAssembly, "Part Class", "Wood Part")
            AddNewPartInstruction(oPart, oMullAssembly, "Color", "Unfinished")
            AddNewPartInstruction(oPart, oMullAssembly, "Interior Species", "Pine")
            AddNewPartInstruction(oPart, oMullAssembly, "Exterior Species", "Pine")
            AddNewPartInstruction(oPart, oMullAssembly, "Quantity", "2")
            oMullAssembly.Parts.Add(oPart)
            ' Only the 45 degree Classic bay gets this single extra filler, cut to the same length
            ' as the pair above.
            If dAngle = 45 Then
                'Add the 2nd piece
                dCoverLength = oMull.Height - 0.125
                sTmpPartNumber = "2038"
                oPart = New MultilevelBomPart(sTmpPartNumber, 1)
                oPart.Description = "Mull Filler 2nd piece" & oMull.MullOrientation.ToString & "  Pine"
                AddNewPartInstruction(oPart, oMullAssembly, "Profile", sTmpPartNumber)
                AddNewPartInstruction(oPart, oMullAssembly, "Part Type", "Mull Filler")
                AddNewPartInstruction(oPart, oMullAssembly, "Cut Length", CStr(dCoverLength))
                AddNewPartInstruction(oPart, oMullAssembly, "Part Class", "Wood Part")
                AddNewPartInstruction(oPart, oMullAssembly, "Color", "Unfinished")
                AddNewPartInstruction(oPart, oMullAssembly, "Interior Species", "Pine")
                AddNewPartInstruction(oPart, oMullAssembly, "Exterior Species", "Pine")
                AddNewPartInstruction(oPart, oMullAssembly, "Quantity", "1")
                oMullAssembly.Parts.Add(oPart)
            End If
        ElseIf (sSeriesName = "Ultra Series") And bIsCSBay And (dAngle = 30 Or dAngle = 45) Then
            dCoverLength = 1.25
            sTmpPartNumber = "2101"
            If dAngle = 45 Then sTmpPartNumber = "2102"
            dPartQty = CInt(Math.Ceiling((oMull.Height - 4) / 8) + 1)
            oPart = New MultilevelBomPart(sTmpPartNumber, dPartQty)
            oPart.Description = "Mull Filler Blocks Pine"
            AddNewPartInstruction(oPart, oMullAssembly, "Profile", sTmpPartNumber)
            AddNewPartInstruction(oPart, oMullAssembly, "Part Type", "Mull Filler")
            AddNewPartInstruction(oPart, oMullAssembly, "Cut Length", CStr(dCoverLength))
            AddNewPartInstruction(oPart, oMullAssembly, "Part Class", "Wood Part")
            AddNewPartInstruction(oPart, oMullAssembly, "Color", "Unfinished")
            AddNewPartInstruction(oPart, oMullAssembly, "Interior Species", "Pine")
            AddNewPartInstruction(oPart, oMullAssembly, "Exterior Species", "Pine")
            AddNewPartInstruction(oPart, oMullAssembly, "Quantity", CStr(dPartQty))
            oMullAssembly.Parts.Add(oPart)
        ElseIf (sSeriesName = "Heritage Series" Or sSeriesName = "Ultra Series") And bIsDHBay And (dAngle = 30 Or dAngle = 45) Then
            dCoverLength = 1.25
            sTmpPartNumber = "2338"
            If dAngle = 45 Then sTmpPartNumber = "2340"
            ' The count uses the same formula as the other blocks, so a mull 48 high gives
            ' Ceiling(44 / 8) + 1 = 7.
            dPartQty = CInt(Math.Ceiling((oMull.Height - 4) / 8) + 1)
            oPart = New MultilevelBomPart(sTmpPartNumber, dPartQty)
            oPart.Description = "Mull Filler Blocks Pine"
            AddNewPartInstruction(oPart, oMullAssembly, "Profile", sTmpPartNumber)
            AddNewPartInstruction(oPart, oMullAssembly, "Part Type", "Mull Filler")
            AddNewPartInstruction(oPart, oMullAssembly, "Cut Length", CStr(dCoverLength))
            AddNewPartInstruction(oPart, oMullAssembly, "Part Class", "Wood Part")
            AddNewPartInstruction(oPart, oMullAssembly, "Color", "Unfinished")
            AddNewPartInstruction(oPart, oMullAssembly, "Interior Species", "Pine")
            AddNewPartInstruction(oPart, oMullAssembly, "Exterior Species", "Pine")
            AddNewPartInstruction(oPart, oMullAssembly, "Quantity", CStr(dPartQty))
            oMullAssembly.Parts.Add(oPart)
        ElseIf (sSeriesName = "Ultra Series") And bIsCSBay And (dAngle = 90) Then
            dCoverLength = oMull.Height - 0.125
            sTmpPartNumber = "4111"
            'Mull Filler
            oPart = New MultilevelBomPart(sTmpPartNumber, 2)
            oPart.Description = "Mull Filler " & oMull.MullOrientation.ToString & "  Pine"
            AddNewPartInstruction(oPart, oMullAssembly, "Profile", sTmpPartNumber)
            AddNewPartInstruction(oPart, oMullAssembly, "Part Type", "Mull Filler")
            AddNewPartInstruction(oPart, oMullAssembly, "Cut Length", CStr(dCoverLength))
            AddNewPartInstruction(oPart, oMullAssembly, "Part Class", "Wood Part")
            AddNewPartInstruction(oPart, oMullAssembly, "Color", "Unfinished")
            AddNewPartInstruction(oPart, oMullAssembly, "Interior Species", "Pine")
            AddNewPartInstruction(oPart, oMullAssembly, "Exterior Species", "Pine")
            AddNewPartInstruction(oPart, oMullAssembly, "Quantity", "2")
            oMullAssembly.Parts.Add(oPart)
            dCoverLength = oMull.Height - 0.125
            sTmpPartNumber = "4112"
            oPart = New MultilevelBomPart(sTmpPartNumber, 2)
            oPart.Description = "Mull Filler 2nd Piece" & oMull.MullOrientation.ToString & "  Pine"
            AddNewPartInstruction(oPart, oMullAssembly, "Profile", sTmpPartNumber)
            AddNewPartInstruction(oPart, oMullAssembly, "Part Type", "Mull Filler")
            AddNewPartInstruction(oPart, oMullAssembly, "Cut Length", CStr(dCoverLength))
            AddNewPartInstruction(oPart, oMullAssembly, "Part Class", "Wood Part")
            AddNewPartInstruction(oPart, oMullAssembly, "Color", "Unfinished")
            AddNewPartInstruction(oPart, oMullAssembly, "Interior Species", "Pine")
            AddNewPartInstruction(oPart, oMullAssembly, "Exterior Species", "Pine")
            AddNewPartInstruction(oPart, oMullAssembly, "Quantity", "2")
            oMullAssembly.Parts.Add(oPart)
        ElseIf (sSeriesName = "Heritage Series") And bIsCSBay And (dAngle = 90) Then
            dCoverLength = oMull.Height - 0.125
            sTmpPartNumber = "2073"
            'Cover Stiffener
            oPart = New MultilevelBomPart(sTmpPartNumber, 2)
            oPart.Description = "Mull Filler " & oMull.MullOrientation.ToString & "  Pine"
            AddNewPartInstruction(oPart, oMullAssembly, "Profile", sTmpPartNumber)
            AddNewPartInstruction(oPart, oMullAssembly, "Part Type", "Mull Filler")
            AddNewPartInstruction(oPart, oMullAssembly, "Cut Length", CStr(dCoverLength))
            AddNewPartInstruction(oPart, oMullAssembly, "Part Class", "Wood Part")
            AddNewPartInstruction(oPart, oMullAssembly, "Color", "Unfinished")
            AddNewPartInstruction(oPart, oMullAssembly, "Interior Species", "Pine")
            AddNewPartInstruction(oPart, oMullAssembly, "Exterior Species", "Pine")
            AddNewPartInstruction(oPart, oMullAssembly, "Quantity", "2")
            oMullAssembly.Parts.Add(oPart)

            dCoverLength = oMull.Height - 0.125
            sTmpPartNumber = "2074"
            oPart = New MultilevelBomPart(sTmpPartNumber, 2)
            oPart.Description = "Mull Filler 2nd Piece" & oMull.MullOrientation.ToString & "  Pine"
            AddNewPartInstruction(oPart, oMullAssembly, "Profile", sTmpPartNumber)
            AddNewPartInstruction(oPart, oMullAssembly, "Part Type", "Mull Filler")
            AddNewPartInstruction(oPart, oMullAssembly, "Cut Length", CStr(dCoverLength))
            AddNewPartInstruction(oPart, oMullAssembly, "Part Class", "Wood Part")
            AddNewPartInstruction(oPart, oMullAssembly, "Color", "Unfinished")
            AddNewPartInstruction(oPart, oMullAssembly, "Interior Species", "Pine")
            AddNewPartInstruction(oPart, oMullAssembly, "Exterior Species", "Pine")
            AddNewPartInstruction(oPart, oMullAssembly, "Quantity", "2")
            oMullAssembly.Parts.Add(oPart)

        ElseIf (sSeriesName = "Classic Series") And bIsCSBay And (dAngle = 90) Then
            dCoverLength = oMull.Height - 0.125
            sTmpPartNumber = "2068"
            'Cover Stiffener
            oPart = New MultilevelBomPart(sTmpPartNumber, 2)
            oPart.Description = "Mull Filler " & oMull.MullOrientation.ToString & "  Pine"
            AddNewPartInstruction(oPart, oMullAssembly, "Profile", sTmpPartNumber)
            AddNewPartInstruction(oPart, oMullAssembly, "Part Type", "Mull Filler")
            AddNewPartInstruction(oPart, oMullAssembly, "Cut Length", CStr(dCoverLength))
            AddNewPartInstruction(oPart, oMullAssembly, "Part Class", "Wood Part")
            AddNewPartInstruction(oPart, oMullAssembly, "Color", "Unfinished")
            AddNewPartInstruction(oPart, oMullAssembly, "Interior Species", "Pine")
            AddNewPartInstruction(oPart, oMullAssembly, "Exterior Species", "Pine")
            AddNewPartInstruction(oPart, oMullAssembly, "Quantity", "2")
            oMullAssembly.Parts.Add(oPart)
            dCoverLength = oMull.Height - 0.125
            sTmpPartNumber = "2069"
            'Cover underlay
            oPart = New MultilevelBomPart(sTmpPartNumber, 2)
            oPart.Description = "Mull Filler 2nd Piece " & oMull.MullOrientation.ToString & "  Pine"
            AddNewPartInstruction(oPart, oMullAssembly, "Profile", sTmpPartNumber)
            AddNewPartInstruction(oPart, oMullAssembly, "Part Type", "Mull Filler")
            AddNewPartInstruction(oPart, oMullAssembly, "Cut Length", CStr(dCoverLength))
            AddNewPartInstruction(oPart, oMullAssembly, "Part Class", "Wood Part")
            AddNewPartInstruction(oPart, oMullAssembly, "Color", "Unfinished")
            AddNewPartInstruction(oPart, oMullAssembly, "Interior Species", "Pine")
            AddNewPartInstruction(oPart, oMullAssembly, "Exterior Species", "Pine")
            AddNewPartInstruction(oPart, oMullAssembly, "Quantity", "2")
            oMullAssembly.Parts.Add(oPart)

            dCoverLength = oMull.Height - 0.125
            sTmpPartNumber = "2070"
            'Cover underlay
            oPart = New MultilevelBomPart(sTmpPartNumber, 2)
            oPart.Description = "Mull Filler 3rd Piece " & oMull.MullOrientation.ToString & "  Pine"
            AddNewPartInstruction(oPart, oMullAssembly, "Profile", sTmpPartNumber)
            AddNewPartInstruction(oPart, oMullAssembly, "Part Type", "Mull Filler")
            AddNewPartInstruction(oPart, oMullAssembly, "Cut Length", CStr(dCoverLength))
            AddNewPartInstruction(oPart, oMullAssembly, "Part Class", "Wood Part")
            AddNewPartInstruction(oPart, oMullAssembly, "Color", "Unfinished")
            AddNewPartInstruction(oPart, oMullAssembly, "Interior Species", "Pine")
            AddNewPartInstruction(oPart, oMullAssembly, "Exterior Species", "Pine")
            AddNewPartInstruction(oPart, oMullAssembly, "Quantity", "2")
            oMullAssembly.Parts.Add(oPart)
            dCoverLength = oMull.Height - 0.125
            sTmpPartNumber = "2071"
            'Cover underlay
            oPart = New MultilevelBomPart(sTmpPartNumber, 2)
            oPart.Description = "Mull Filler 4th Piece " & oMull.MullOrientation.ToString & "  Pine"
            AddNewPartInstruction(oPart, oMullAssembly, "Profile", sTmpPartNumber)
            AddNewPartInstruction(oPart, oMullAssembly, "Part Type", "Mull Filler")
            AddNewPartInstruction(oPart, oMullAssembly, "Cut Length", CStr(dCoverLength))
            AddNewPartInstruction(oPart, oMullAssembly, "Part Class", "Wood Part")
            AddNewPartInstruction(oPart, oMullAssembly, "Color", "Unfinished")
            AddNewPartInstruction(oPart, oMullAssembly, "Interior Species", "Pine")
            AddNewPartInstruction(oPart, oMullAssembly, "Exterior Species", "Pine")
            AddNewPartInstruction(oPart, oMullAssembly, "Quantity", "2")
            oMullAssembly.Parts.Add(oPart)
        ElseIf (sSeriesName = "Classic Series") And bIsDHBay Then
            ' Only this first Classic double-hung filler is cut to the full mull height. The two
            ' after it are 0.125 shorter.
            dCoverLength = oMull.Height
            sTmpPartNumber = "2320"
            If dAngle = 45 Then
                sTmpPartNumber = "2324"
            End If
            'Cover Stiffener
            oPart = New MultilevelBomPart(sTmpPartNumber, 1)
            oPart.Description = "Mull Filler " & oMull.MullOrientation.ToString & "  Pine"
            AddNewPartInstruction(oPart, oMullAssembly, "Profile", sTmpPartNumber)
            AddNewPartInstruction(oPart, oMullAssembly, "Part Type", "Mull Filler")
            AddNewPartInstruction(oPart, oMullAssembly, "Cut Length", CStr(dCoverLength))
            AddNewPartInstruction(oPart, oMullAssembly, "Part Class", "Wood Part")
            AddNewPartInstruction(oPart, oMullAssembly, "Color", "Unfinished")
            AddNewPartInstruction(oPart, oMullAssembly, "Interior Species", "Pine")
            AddNewPartInstruction(oPart, oMullAssembly, "Exterior Species", "Pine")
            AddNewPartInstruction(oPart, oMullAssembly, "Quantity", "1")
            oMullAssembly.Parts.Add(oPart)
            ' The middle Classic double-hung filler is the same profile at every angle and is
            ' added as a pair.
            dCoverLength = oMull.Height - 0.125
            sTmpPartNumber = "2328"
            'Cover underlay
            oPart = New MultilevelBomPart(sTmpPartNumber, 2)
            oPart.Description = "Mull Filler 2nd Piece " & oMull.MullOrientation.ToString & "  Pine"
            AddNewPartInstruction(oPart, oMullAssembly, "Profile", sTmpPartNumber)
            AddNewPartInstruction(oPart, oMullAssembly, "Part Type", "Mull Filler")
            AddNewPartInstruction(oPart, oMullAssembly, "Cut Length", CStr(dCoverLength))
            AddNewPartInstruction(oPart, oMullAssembly, "Part Class", "Wood Part")
            AddNewPartInstruction(oPart, oMullAssembly, "Color", "Unfinished")
            AddNewPartInstruction(oPart, oMullAssembly, "Interior Species", "Pine")
            AddNewPartInstruction(oPart, oMullAssembly, "Exterior Species", "Pine")
            AddNewPartInstruction(oPart, oMullAssembly, "Quantity", "2")
            oMullAssembly.Parts.Add(oPart)
            ' The third Classic double-hung filler follows the same 45 degree switch as the first,
            ' with quantity 1.
            dCoverLength = oMull.Height - 0.125
            sTmpPartNumber = "2322"
            If dAngle = 45 Then
                sTmpPartNumber = "2326"
            End If
            'Cover underlay
            oPart = New MultilevelBomPart(sTmpPartNumber, 1)
            oPart.Description = "Mull Filler 3rd Piece " & oMull.MullOrientation.ToString & "  Pine"
            AddNewPartInstruction(oPart, oMullAssembly, "Profile", sTmpPartNumber)
            AddNewPartInstruction(oPart, oMullAssembly, "Part Type", "Mull Filler")
            AddNewPartInstruction(oPart, oMullAssembly, "Cut Length", CStr(dCoverLength))
            AddNewPartInstruction(oPart, oMullAssembly, "Part Class", "Wood Part")
            AddNewPartInstruction(oPart, oMullAssembly, "Color", "Unfinished")
            AddNewPartInstruction(oPart, oMullAssembly, "Interior Species", "Pine")
            AddNewPartInstruction(oPart, oMullAssembly, "Exterior Species", "Pine")
            AddNewPartInstruction(oPart, oMullAssembly, "Quantity", "1")
            oMullAssembly.Parts.Add(oPart)
        End If

        ' This check stands apart from the filler chain above, so every Classic casement or
        ' double-hung bay also gets two B5113 PVC exterior covers, whatever the angle.
        If (sSeriesName = "Classic Series") And (bIsCSBay Or bIsDHBay) Then
            sTmpPartNumber = "B5113"
            ' Casement bays cut the PVC cover 0.1875 shorter than the mull, and double-hung bays
            ' cut it 0.0625 shorter. A mull 60 high gives 59.8125 or 59.9375.
            dCoverLength = oMull.Height - 0.1875
            If bIsDHBay Then dCoverLength = oMull.Height - 0.0625
            dPartQty = 2
            'Add the 4th part
            oPart = New MultilevelBomPart(sTmpPartNumber, dPartQty)
            ' Unlike the other covers, this description leaves out the angle text and gives only
            ' the orientation.
            oPart.Description = "Mull Cover Exterior " & oMull.MullOrientation.ToString
            AddNewPartInstruction(oPart, oMullAssembly, "Profile", sTmpPartNumber)
            AddNewPartInstruction(oPart, oMullAssembly, "Quantity", CStr(dPartQty))
            AddNewPartInstruction(oPart, oMullAssembly, "Part Type", "Exterior Mull Cover")
            AddNewPartInstruction(oPart, oMullAssembly, "Cut Length", CStr(dCoverLength))
            ' The PVC cover carries the full exterior colour set, built from the same Classic
            ' FinishColorExt and finish values as the coil stock cover.
            AddNewPartInstruction(oPart, oMullAssembly, "Part Class", "PVC Component")
            AddNewPartInstruction(oPart, oMullAssembly, "Color", FinishColorExt)
            AddNewPartInstruction(oPart, oMullAssembly, "Finish Type", FinishExt)
            AddNewPartInstruction(oPart, oMullAssembly, "Milenix Color Code", ColorExt)
            AddNewPartInstruction(oPart, oMullAssembly, "Color Abbreviation", FinishTypeAbbreviationExt)
            AddNewPartInstruction(oPart, oMullAssembly, "Color_QA", FinishTypeCodeExt)
            oMullAssembly.Parts.Add(oPart)
        End If
    End Sub
#End Region
#End Region

End Class
