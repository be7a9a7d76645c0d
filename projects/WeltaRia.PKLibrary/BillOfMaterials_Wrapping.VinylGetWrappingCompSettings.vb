' Builds wrapping and cutting data for vinyl window bills of materials. One routine turns
' attribute lookups for the first window's series into per-side thickness, offset and joint
' settings, and another checks the attribute table for laminated cut lengths. Two routines rewrite
' an assembly's part list in place: radius head pieces are merged into a single head part, and
' octagon accessory parts take their lengths and descriptions from one template part chosen by the
' window's shape. The last pair merges the horizontal component segments of radius or geometric
' heads: the outer function selects the head segments, and the inner one recomputes their
' endpoints and lengths from the vertical mulls.
Imports System.Collections.Generic

Imports System.Linq
Imports ZALDETIA.BOMLibrary
Imports TormeVex
Imports WeltaRia
Imports ZALDETIA.DataServicesLibrary
Imports ZALDETIA.WindowsLibrary


Partial Public Class BillOfMaterials_Wrapping
    Inherits VSAPKLibrary
    ''' <summary>
    ''' Side values come from attribute group 213, keyed by series name, part description and side
    ''' name. The 'T' fields take the lookup values, while every 'O' field starts at zero and only
    ''' the door case below fills one.
    ''' </summary>
    Private Shared Function VinylGetWrappingCompSettings(ByRef common As AVSACommon, ByVal oAssembly As MultilevelBom, ByVal strPartDescription As String) As CompSettings
        Dim theDraw As New CompSettings

        ' Only common.Windows(0) supplies the series and the lookup context, so common.Windows
        ' must hold at least one window.
        Dim SeriesName As String = common.Windows(0).SeriesName.ToString
        Dim PartDescription As String = strPartDescription
        Dim drip_cap_thickness As Single = 0.0
        Dim DripcapDimension As Boolean = False
        Dim IsOctagon As Boolean = False
        ' Each flag becomes True if any window in common qualifies, so a single drip cap window is
        ' enough to thicken the head.
        For Each win As AWindow In common.Windows
            If CSSharedFunctions.CC_IsVinylDripCapNeeded(win) Then
                DripcapDimension = True
            End If
            If CSSharedFunctions.CC_IsOctagon(win) Then
                IsOctagon = True
            End If
        Next
        ' Drip cap thickness is only added on exterior assemblies. For example, Windquest Series
        ' gives 0.375, so a head lookup of 0.5 becomes a HeadT of 0.875. Other series keep 0.
        If DripcapDimension And oAssembly.Name.Contains("Exterior") Then
            If common.Windows(0).SeriesName = "Latitude Series" Then
                drip_cap_thickness = 0.25
            End If
            If common.Windows(0).SeriesName = "Windquest Series" Then
                drip_cap_thickness = 0.375
            End If
        End If
        ' The first door window that is not a transom configuration switches every later lookup to
        ' the '-Door' series rows. Exit For keeps the suffix from being appended twice.
        For Each win As AWindow In common.Windows
            If win.BaseProductType.ToString.Contains("Door") And Not win.ProductConfiguration.ToString.Contains("Transom") Then
                SeriesName += "-Door"
                Exit For
            End If
        Next

        Dim headvalue As String = CommonConstants.PK_LookupAttribute(common.Windows(0), "213", SeriesName, PartDescription, "Head")
        Dim leftsidevalue As String = CommonConstants.PK_LookupAttribute(common.Windows(0), "213", SeriesName, PartDescription, "LeftSide")
        Dim rightSidevalue As String = CommonConstants.PK_LookupAttribute(common.Windows(0), "213", SeriesName, PartDescription, "RightSide")
        Dim Sillvalue As String = CommonConstants.PK_LookupAttribute(common.Windows(0), "213", SeriesName, PartDescription, "Sill")
        theDraw.HeadO = 0.0
        theDraw.LeftSideO = 0.0
        theDraw.RightSideO = 0.0
        theDraw.SillO = 0.0
        ' A non-numeric or missing lookup leaves the matching field as CompSettings initialised
        ' it. Only the head gets the drip cap thickness added.
        If IsNumeric(headvalue) Then theDraw.HeadT = CSng(headvalue) + drip_cap_thickness
        If IsNumeric(leftsidevalue) Then theDraw.LeftSideT = CSng(leftsidevalue)
        If IsNumeric(rightSidevalue) Then theDraw.RightSideT = CSng(rightSidevalue)
        If IsNumeric(Sillvalue) Then theDraw.SillT = CSng(Sillvalue)

        ' heavy duty fix for outswing doors
        If SeriesName.Contains("Door") Then
            ' For door series the sill value moves from the thickness field to the offset field.
            ' SillO takes the same Sill lookup, and SillT is reset to zero even when the lookup is
            ' not numeric.
            Dim SillOutswingValue As String = CommonConstants.PK_LookupAttribute(common.Windows(0), "213", SeriesName, PartDescription, "Sill")
            If IsNumeric(SillOutswingValue) Then
                theDraw.SillO = CSng(CommonConstants.PK_LookupAttribute(common.Windows(0), "213", SeriesName, PartDescription, "Sill"))
            End If
            theDraw.SillT = 0.0
        End If

        ' The value named HeadTypeValue reads the sill construction type and drives RectSill,
        ' while SillTypeValue reads the head type and drives RectHead. Strings that match no case
        ' leave the field untouched.
        Dim HeadTypeValue As String = CommonConstants.PK_LookupAttribute(common.Windows(0), "213", SeriesName, PartDescription, "ConstructionType-Sill")
        Dim SillTypeValue As String = CommonConstants.PK_LookupAttribute(common.Windows(0), "213", SeriesName, PartDescription, "ConstructionType-Head")
        Select Case HeadTypeValue
            Case "LapSillThrough"
                theDraw.RectSill = ConstructionType.LapSillThrough
            Case "LapSideThrough"
                theDraw.RectSill = ConstructionType.LapSideThrough
            Case "Miter"
                theDraw.RectSill = ConstructionType.Miter
        End Select
        Select Case SillTypeValue
            Case "LapHeadThrough"
                theDraw.RectHead = ConstructionType.LapHeadThrough
            Case "LapSideThrough"
                theDraw.RectHead = ConstructionType.LapSideThrough
            Case "Miter"
                theDraw.RectHead = ConstructionType.Miter
        End Select

        ' Octagon extension jambs get no thickness on any side, whatever the lookups returned.
        If IsOctagon And strPartDescription.Contains("Extension Jamb") Then
            theDraw.HeadT = 0.0
            theDraw.LeftSideT = 0.0
            theDraw.RightSideT = 0.0
            theDraw.SillT = 0.0
            theDraw.RectSill = ConstructionType.Miter
            theDraw.RectHead = ConstructionType.Miter
        End If

        ' These assignments run last, so the returned settings always carry Miter for the
        ' rectangular head and sill and for every radius and polygon joint listed, regardless of
        ' the construction type lookups above.
        theDraw.RectHead = ConstructionType.Miter
        theDraw.RectSill = ConstructionType.Miter
        theDraw.RadExtEyeSide = ConstructionType.Miter
        theDraw.RadEyeSill = ConstructionType.Miter
        theDraw.RadQEyeTSide = ConstructionType.Miter
        theDraw.RadGothicHead = ConstructionType.Miter
        theDraw.PolyTrapSSide = ConstructionType.Miter
        theDraw.PolyTrapTSide = ConstructionType.Miter
        theDraw.PolyClipHead = ConstructionType.Miter
        theDraw.PolyPointHead = ConstructionType.Miter
        theDraw.PolyPointSill = ConstructionType.Miter

        Return theDraw
    End Function

    ''' <summary>
    ''' Returns True as soon as any attribute row for the profile in the given group has 'Laminate'
    ''' in its Attr3 column. No rows, or no matching row, give False.
    ''' </summary>
    Private Function VinylCheckforLaminatedParts(ByVal PartProfile As String, ByVal TableID As String) As Boolean
        ' Verifies if a Vinyl System Requires Cutting Length Calculations for Laminating
        Dim bIsLaminatedPart As Boolean = False
        ' Single quotes in PartProfile are doubled so the value stays inside the SQL string
        ' literal. TableID is written unquoted, so it must be a numeric group id.
        Dim strSqlString As String = "SELECT AttrValue, Attr3 FROM Attributes WHERE GroupID = " & TableID & " AND Attr1 = '" & Replace(PartProfile, "'", "''") & "'"

        Dim dtDimensionAttributes As DataTable = Nothing
        FillAttributeDataset(strSqlString, dtDimensionAttributes)

        For Each drPartLength As DataRow In dtDimensionAttributes.Rows
            If drPartLength IsNot Nothing Then
                Dim strPartLengthType As String = drPartLength("Attr3")
                If strPartLengthType.Contains("Laminate") = True Then
                    bIsLaminatedPart = True
                    Exit For
                End If
            End If
        Next

        Return bIsLaminatedPart
    End Function

    ''' <summary>
    ''' Merges a radius head made of several head pieces into one part. The first head part carries
    ''' the summed cut length, and the other head parts are marked for removal. All changes are made
    ''' in place on oAssembly.Parts.
    ''' </summary>
    Private Sub CombineRadiusHeadParts(ByRef oAssembly As MultilevelBom)
        '*************************************************************************************
        ' Look at vinyl head part length, combine parts and make head one part
        ' KBB135623 - Combine Radius Head Parts Length.
        '*************************************************************************************
        Dim WidOneHeadPart As Boolean = True
        Dim oPartListSide As New MultilevelBomPartList
        Dim HeadCount As Integer = 0
        ' Counts only head parts that have both a Radius and a Cut Length instruction. When there
        ' is a single such part, nothing is combined.
        For Each oBomPart As MultilevelBomPart In oAssembly.Parts

            If oBomPart.Instructions("Radius") IsNot Nothing And oBomPart.Instructions("Cut Length") IsNot Nothing And oBomPart.Description.Contains("Head") Then
                HeadCount = HeadCount + 1

            End If
        Next

        Dim CombinedHeadLength As Single = 0.0
        If HeadCount > 1 Then

            ' The sum covers every head part with a numeric cut length, not only those with a
            ' Radius instruction. For example, heads of 20, 15 and 20 give a CombinedHeadLength of
            ' 55.
            For Each oBomPart As MultilevelBomPart In oAssembly.Parts
                If oBomPart.Instructions("Cut Length") Is Nothing Then Continue For
                If IsNumeric(oBomPart.Instructions("Cut Length").Value) And oBomPart.Description.Contains("Head") Then
                    CombinedHeadLength = CombinedHeadLength + CDbl(oBomPart.Instructions("Cut Length").Value)
                    oPartListSide.Add(oBomPart)
                End If
            Next
        End If

        WidOneHeadPart = True
        ' Combining needs more than two collected head parts, so an assembly with exactly two is
        ' left as it is.
        If oPartListSide.Count > 2 Then
            For Each oBomPart As MultilevelBomPart In oAssembly.Parts
                If Not oBomPart.Instructions("Cut Length") Is Nothing Then
                    ' WidOneHeadPart stays True until the first head part with a cut length has
                    ' been rewritten. After that, every further head part falls through to the
                    ' removal branch.
                    If WidOneHeadPart And oBomPart.Description.Contains("Head") Then
                        oBomPart.Instructions("Cut Length").Value = CombinedHeadLength
                        ' The fractional text gets a trailing inch mark (Chr(34)) and is written
                        ' only where the part already has that instruction.
                        Dim mmFraction As String = GeneralMath.ConvertDecimalToFraction(CombinedHeadLength) & Chr(34)
                        If Not oBomPart.Instructions("Cut Length (Fractional Inches)") Is Nothing Then
                            oBomPart.Instructions("Cut Length (Fractional Inches)").Value = mmFraction
                        End If
                        WidOneHeadPart = False
                        Continue For
                    End If

                    If Not WidOneHeadPart And oBomPart.Description.Contains("Head") Then
                        ' Later head parts stay in the list and are marked with a RemoveAssembly
                        ' instruction instead of being deleted here.
                        Dim oroute As New MultilevelBomInstruction("RemoveAssembly", "#$%&%")
                        oBomPart.Instructions.Add(oroute)
                    End If
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' Makes octagon accessory parts share the lengths of one template part picked from the first
    ''' window's shape. A first pass finds the template and records its cut and part lengths,
    ''' fractional texts, Value and renamed description. A second pass writes these onto other parts
    ''' by 1-based list position. For wider windows, a last pass copies the Head/Sill part onto the
    ''' head at position 5.
    ''' </summary>
    Private Sub OverrideOctogonAccessoryPartLengths(ByVal Common As VSACommon, ByRef oAssembly As MultilevelBom)
        '*************************************************************************************
        ' Look at vinyl Octagon accessory window, and sort parts(left,right,head,sill)
        ' Override sill part cut length to head/sill
        ' Override Left and Right cut length to head/side
        ' KBB135362 - System LJ-Octagon Accessory windows to accommodate the glass at the bottom sash as well.
        '*************************************************************************************
        Dim vinylheadside As Single = 0.0
        Dim vinylheadsidepartlengthfrac As String = ""

        Dim leftrightheadsidepartlengthfrac As String = ""
        Dim leftrightheadsidepartlength As Single = 0.0
        Dim vinylleftrighthead As String = ""
        Dim vinylleftrightheadside As Single = 0.0

        Dim isVerticalisSQ As Boolean = False
        Dim isVerticalisRE As Boolean = False
        Dim isSquare As Boolean = False

        Dim octogonheadpp As MultilevelBomPart = Nothing
        Dim octogonleftrightheadsidepp As MultilevelBomPart = Nothing
        ' These comparisons of the first window's width and height choose the branch: wider than
        ' tall, taller than wide, or square.
        isVerticalisSQ = Common.Windows(0).Width > Common.Windows(0).Height
        isVerticalisRE = Common.Windows(0).Height > Common.Windows(0).Width
        isSquare = Common.Windows(0).Height = Common.Windows(0).Width

        For Each oBomPart As MultilevelBomPart In oAssembly.Parts
            ' Square and tall windows use the first Sill part as the template and rename it
            ' Head/Side. Exit For stops the search at that part.
            If isSquare = True Or isVerticalisRE = True Then

                'SQ or RE
                If oBomPart.Description.Contains("Sill") Then
                    octogonheadpp = oBomPart

                    If Not oBomPart.Instructions("Cut Length") Is Nothing AndAlso IsNumeric(oBomPart.Instructions("Cut Length").Value) Then
                        vinylheadside = CSng(oBomPart.Instructions("Cut Length").Value)
                    End If
                    If Not oBomPart.Instructions("Cut Length (Fractional Inches)") Is Nothing Then
                        vinylheadsidepartlengthfrac = oBomPart.Instructions("Cut Length (Fractional Inches)").Value
                    End If

                    If Not oBomPart.Instructions("Part Length") Is Nothing AndAlso IsNumeric(oBomPart.Instructions("Part Length").Value) Then
                        leftrightheadsidepartlength = CSng(oBomPart.Instructions("Part Length").Value)
                    End If
                    If Not oBomPart.Instructions("Part Length (Fractional Inches)") Is Nothing Then
                        leftrightheadsidepartlengthfrac = oBomPart.Instructions("Part Length (Fractional Inches)").Value
                    End If
                    oBomPart.Description = oBomPart.Description.Replace("Sill", "Head/Side")

                    vinylleftrighthead = oBomPart.Description
                    vinylleftrightheadside = oBomPart.Value
                    Exit For
                End If

            Else

                ' For wide windows only parts carrying a Part Orientation instruction are
                ' examined. The first vertical Left part becomes the template, with its
                ' description renamed 'Left/Right '. Sill parts met before it are renamed
                ' Head/Sill, and the last of them is kept for the final pass.
                If isVerticalisSQ AndAlso Not oBomPart.Instructions("Part Orientation") Is Nothing Then
                    If oBomPart.Description.Contains("Left") And oBomPart.Instructions("Part Orientation").Value = "Vertical" Then
                        octogonheadpp = oBomPart

                        If Not oBomPart.Instructions("Cut Length") Is Nothing AndAlso IsNumeric(oBomPart.Instructions("Cut Length").Value) Then
                            vinylheadside = CSng(oBomPart.Instructions("Cut Length").Value)
                        End If
                        If Not oBomPart.Instructions("Cut Length (Fractional Inches)") Is Nothing Then
                            vinylheadsidepartlengthfrac = oBomPart.Instructions("Cut Length (Fractional Inches)").Value

                        End If

                        If Not oBomPart.Instructions("Part Length") Is Nothing AndAlso IsNumeric(oBomPart.Instructions("Part Length").Value) Then
                            leftrightheadsidepartlength = CSng(oBomPart.Instructions("Part Length").Value)
                        End If
                        If Not oBomPart.Instructions("Part Length (Fractional Inches)") Is Nothing Then
                            leftrightheadsidepartlengthfrac = oBomPart.Instructions("Part Length (Fractional Inches)").Value
                        End If
                        oBomPart.Description = oBomPart.Description.Replace("Left", "Left/Right ")


                        vinylleftrighthead = oBomPart.Description
                        vinylleftrightheadside = oBomPart.Value
                        Exit For

                    End If
                    If oBomPart.Description.Contains("Sill") Then
                        octogonleftrightheadsidepp = oBomPart
                        octogonleftrightheadsidepp.Description = octogonleftrightheadsidepp.Description.Replace("Sill", "Head/Sill")

                    End If
                End If
            End If

        Next

        ' If no template was found, overridden parts receive zero lengths, empty fractional text,
        ' a zero Value and an empty description.
        Dim IPos As Integer = 0
        For Each oBomPart As MultilevelBomPart In oAssembly.Parts
            IPos = IPos + 1
            If oBomPart Is octogonheadpp Then
                Continue For
            End If
            Dim overriding As Boolean = False

            ' Positions are counted from 1 over the whole part list. Square windows override every
            ' part except the template, wide windows keep positions 1 and 5, and tall windows keep
            ' positions 3 and 7.
            If isSquare = True Then
                overriding = True
            End If
            If isVerticalisSQ = True Then
                If Not (IPos = 1 Or IPos = 5) Then
                    overriding = True
                End If
            End If
            If isVerticalisRE = True Then
                If Not (IPos = 3 Or IPos = 7) Then
                    overriding = True
                End If
            End If
            If overriding = True Then
                If Not oBomPart.Instructions("Cut Length") Is Nothing Then
                    oBomPart.Instructions("Cut Length").Value = vinylheadside
                End If
                If Not oBomPart.Instructions("Cut Length (Fractional Inches)") Is Nothing Then
                    oBomPart.Instructions("Cut Length (Fractional Inches)").Value = vinylheadsidepartlengthfrac
                End If
                If Not oBomPart.Instructions("Part Length") Is Nothing Then
                    oBomPart.Instructions("Part Length").Value = leftrightheadsidepartlength
                End If
                If Not oBomPart.Instructions("Part Length (Fractional Inches)") Is Nothing Then
                    oBomPart.Instructions("Part Length (Fractional Inches)").Value = leftrightheadsidepartlengthfrac
                End If
                oBomPart.Value = vinylleftrightheadside
                oBomPart.Description = vinylleftrighthead
            End If
        Next
        ' Position 5, which the loop above leaves alone for wide windows, takes the Head/Sill
        ' part's lengths, Value and description when it is a head part other than that Head/Sill
        ' part. Each length is copied only where both parts have the instruction.
        If isVerticalisSQ = True Then
            If Not octogonleftrightheadsidepp Is Nothing Then

                Dim IPosHead As Integer = 0
                For Each osecondoBomPart As MultilevelBomPart In oAssembly.Parts

                    IPosHead = IPosHead + 1
                    If IPosHead = 5 And osecondoBomPart.Description.Contains("Head") And Not osecondoBomPart Is octogonleftrightheadsidepp Then
                        If Not osecondoBomPart.Instructions("Cut Length") Is Nothing And Not octogonleftrightheadsidepp.Instructions("Cut Length") Is Nothing Then
                            osecondoBomPart.Instructions("Cut Length").Value = octogonleftrightheadsidepp.Instructions("Cut Length").Value
                        End If
                        If Not osecondoBomPart.Instructions("Cut Length (Fractional Inches)") Is Nothing And Not octogonleftrightheadsidepp.Instructions("Cut Length (Fractional Inches)") Is Nothing Then
                            osecondoBomPart.Instructions("Cut Length (Fractional Inches)").Value = octogonleftrightheadsidepp.Instructions("Cut Length (Fractional Inches)").Value
                        End If
                        If Not osecondoBomPart.Instructions("Part Length") Is Nothing And Not octogonleftrightheadsidepp.Instructions("Part Length") Is Nothing Then
                            osecondoBomPart.Instructions("Part Length").Value = octogonleftrightheadsidepp.Instructions("Part Length").Value
                        End If
                        If Not osecondoBomPart.Instructions("Part Length (Fractional Inches)") Is Nothing And Not octogonleftrightheadsidepp.Instructions("Part Length (Fractional Inches)") Is Nothing Then
                            osecondoBomPart.Instructions("Part Length (Fractional Inches)").Value = octogonleftrightheadsidepp.Instructions("Part Length (Fractional Inches)").Value
                        End If
                        osecondoBomPart.Value = octogonleftrightheadsidepp.Value
                        osecondoBomPart.Description = octogonleftrightheadsidepp.Description

                        Exit Sub
                    End If
                Next
            End If

        End If

    End Sub


    ''' <summary>
    ''' Returns the segments unchanged unless some window in the first window's sub mull group is a
    ''' radius head or geometric, or when four or more horizontal segments exist. Otherwise the
    ''' result lists the non-horizontal segments in their original order, followed by the horizontal
    ''' segments that CombineHeadSegmentLengths returns.
    ''' </summary>
    Private Function CombineRadiusGeometricCompSegments(ByVal Common As VSACommon, ByRef oCompSegs() As CompSegment) As CompSegment()
        'CombineHeadSegments

        Dim oHeadSegs() As CompSegment
        Dim completeList As New List(Of CompSegment)(UBound(oCompSegs))

        ' The sub mull group built from the first window supplies the windows that are checked for
        ' radius and geometric shapes.
        Dim NewPB As MullHelpers.SubMullGroup = MullHelpers.GetSMGFromWindow(Common.Windows(0))

        Dim IsRadiusHead As Boolean = False
        Dim IsGeometric As Boolean = False

        For Each win As AWindow In NewPB.WIDs
            If CSSharedFunctions.CC_IsRadiusHead(win) Then IsRadiusHead = True
            If CSSharedFunctions.CC_IsGeometric(win) Then IsGeometric = True
        Next


        If Not IsRadiusHead And Not IsGeometric Then
            Return oCompSegs
        End If


        Dim d As Integer = 0
        ' oHeadSegs grows by one slot per horizontal segment, so after the loop it holds those
        ' segments in their original order.
        ReDim oHeadSegs(0)
        For i As Integer = 0 To UBound(oCompSegs)
            If oCompSegs(i).Orientation = Orientation.Horizontal Then
                ReDim Preserve oHeadSegs(d)
                oHeadSegs(d) = oCompSegs(i)
                d = d + 1
            End If

        Next
        ' A UBound greater than 2 means four or more horizontal segments, and those are returned
        ' without merging.
        If UBound(oHeadSegs) > 2 Then 'only for Sec or Sec auto mull simples.(call the code below)
            Return oCompSegs
        End If

        oHeadSegs = CombineHeadSegmentLengths(Common, oHeadSegs)


        ' Horizontal segments from the input are skipped here. Only the ones
        ' CombineHeadSegmentLengths returns go into the result, so any segment it drops is gone.
        For Each segment As CompSegment In oCompSegs
            If segment.Orientation = Orientation.Horizontal Then
                Continue For
            End If
            completeList.Add(segment)
        Next


        For Each segment As CompSegment In oHeadSegs
            If segment.Orientation = Orientation.Horizontal Then
                completeList.Add(segment)
            End If
        Next

        Return completeList.ToArray

    End Function
    ''' <summary>
    ''' Reworks head segments using the vertical mulls of the first window's sub mull group. When
    ''' any window is geometric, that branch is taken even if a radius head is also present. There,
    ''' only the first and last head segments are returned, each meeting at the top of the center
    ''' mull.
    ''' </summary>
    Private Function CombineHeadSegmentLengths(ByVal Common As VSACommon, ByRef oHeadSegs() As CompSegment) As CompSegment()
        Dim completeList As New List(Of CompSegment)(UBound(oHeadSegs))
        ' Both flags are recomputed here from the same sub mull group that the caller examined.
        Dim NewPB As MullHelpers.SubMullGroup = MullHelpers.GetSMGFromWindow(Common.Windows(0))

        Dim IsRadiusHead As Boolean = False
        Dim IsGeometric As Boolean = False

        For Each win As AWindow In NewPB.WIDs
            If CSSharedFunctions.CC_IsRadiusHead(win) Then IsRadiusHead = True
            If CSSharedFunctions.CC_IsGeometric(win) Then IsGeometric = True
        Next


        If IsGeometric Then
            Dim LeftMullFound As Boolean = False
            Dim RightMullFound As Boolean = False
            Dim LeftCount As Integer = 0
            Dim RightCount As Integer = 0
            Dim CenterCount As Integer = 0
            Dim CenterLeftMullWidHeight As Single = 0.0
            Dim CenterMullMidX As Single = 0.0
            Dim Leftadd As Single = 0.0
            Dim Rightadd As Single = 0.0
            Dim LeftsideHead As Single = 0.0
            Dim RightsideHead As Single = 0.0
            Dim RightMullWidWidth As Single = 0.0

            ' GetMullPosition decides the case for each vertical mull. Each case records the
            ' window heights and offsets that the length formulas use, and a later mull of the
            ' same position overwrites the values of an earlier one.
            For Each TheMull As ParadigmPlus.Mull In NewPB.Mulls
                If TheMull.MullOrientation = MullOrientations.Vertical Then
                    Dim Pos As String = GetMullPosition(TheMull)
                    Select Case Pos
                        ' A Center mull supplies the meeting point: its mid X and the height from
                        ' ReCalculateVerticalMullHeight. It sets the flag named LeftMullFound, and
                        ' only that flag enables the rewrite below.
                        Case "Center"
                            LeftMullFound = True
                            CenterCount = CenterCount + 1
                            'a center left mull could be a miss hanging (sub mull)
                            CenterLeftMullWidHeight = ReCalculateVerticalMullHeight(Common, TheMull)
                            'Sa2003-20 ( Win QD _S_ Win QD  _S_ Win Head _S_ Win Geo  _s_ Win Head _S_ Win QD ) The head break to the left of the center mull should go from the end of the LR geo_s_ to the end of the head in the center sub mull.
                            If TheMull.LeftWindows.Count > 0 Then
                                Dim CenterMullWIDTL As AWindow = TheMull.LeftWindows(0)
                                'KBB40999 (Win QD _S_ Win QD  _S_ Win Head _S_ Win Geo  _s_ Win Head _S_ Win QD ) - The bullnose cut should start at tip of head instead of ending at it.
                                If CenterMullWIDTL.LeftMulls.Count = 0 Then
                                    If Not (CenterMullWIDTL.Dimensions("Frame Short Side") Is Nothing) Then
                                        ' StartY minus the negated Frame Short Side equals StartY
                                        ' plus that dimension. For example, StartY 10 with a short
                                        ' side of 4 gives Leftadd 14. It is set only when the
                                        ' window has no mulls further left.
                                        Leftadd = CenterMullWIDTL.StartY - (-CenterMullWIDTL.Dimensions("Frame Short Side").Value)
                                    End If
                                End If
                                ' LeftsideHead is later matched against segment end Y values to
                                ' find the segment whose end angles are borrowed.
                                LeftsideHead = CenterMullWIDTL.EndY
                            End If

                            'the center mull need to be name as center, however, for this bug, it will be same as left Mulls.
                            CenterMullMidX = TheMull.StartX + TheMull.Width / 2.0F

                            If TheMull.RightWindows.Count > 0 Then
                                Dim CenterMullWIDTR As AWindow = TheMull.RightWindows(0)
                                'KBB40999 (Win QD _S_ Win QD  _S_ Win Head _S_ Win Geo  _s_ Win Head _S_ Win QD ) - The bullnose cut should start at tip of head instead of ending at it.
                                If CenterMullWIDTR.RightMulls.Count = 0 Then
                                    If Not (CenterMullWIDTR.Dimensions("Frame Short Side") Is Nothing) Then
                                        Rightadd = CenterMullWIDTR.StartY - (-CenterMullWIDTR.Dimensions("Frame Short Side").Value)
                                    End If
                                End If
                                RightsideHead = CenterMullWIDTR.EndY
                                ' RightMullWidWidth is the right window's far X edge and serves as
                                ' the end of the right slope's base.
                                RightMullWidWidth = CenterMullWIDTR.EndX
                            End If
                        ' Left and Right mulls only refine Leftadd and Rightadd from their outer
                        ' windows, and only when those windows have no further mull beyond them.
                        Case "Left"
                            RightMullFound = True
                            LeftCount = LeftCount + 1
                            If TheMull.LeftWindows.Count > 0 Then
                                Dim LeftMullWIDTL As AWindow = TheMull.LeftWindows(0)
                                If LeftMullWIDTL.LeftMulls.Count = 0 Then
                                    'Sa2003-26 (Win QD _S_ Win Geo  _s_ Win Head _S_ Win QD ) The geo bullnose cut should start from tip of head instead of ending at it.
                                    If Not (LeftMullWIDTL.Dimensions("Frame Short Side") Is Nothing) Then
                                        Leftadd = LeftMullWIDTL.StartY - (-LeftMullWIDTL.Dimensions("Frame Short Side").Value)
                                    End If
                                End If
                            End If
                        Case "Right"
                            RightMullFound = True
                            RightCount = RightCount + 1
                            If TheMull.RightWindows.Count > 0 Then
                                Dim RightMullWIDTR As AWindow = TheMull.RightWindows(0)
                                If RightMullWIDTR.RightMulls.Count = 0 Then
                                    If Not (RightMullWIDTR.Dimensions("Frame Short Side") Is Nothing) Then
                                        Rightadd = RightMullWIDTR.StartY - (-RightMullWIDTR.Dimensions("Frame Short Side").Value)
                                    End If
                                End If
                            End If
                    End Select
                End If
            Next
            ' Without a Center mull the geometric branch adds nothing, so an empty array is
            ' returned.
            If LeftMullFound Then
                Dim NewCompSegs(UBound(oHeadSegs)) As CompSegment
                Dim TotalLength As Single = 0.0
                For j As Integer = 0 To UBound(oHeadSegs)
                    If j = 0 Then
                        For k = 0 To UBound(oHeadSegs) 'find the head end point:
                            ' Exact Single equality picks the first sloped segment (start and end
                            ' Y differ) that ends at LeftsideHead. Segment 0 then takes that
                            ' segment's end angles, and its end moves to the center mull point. If
                            ' no segment matches, segment 0 is not added.
                            If oHeadSegs(k).EndPoint.Y = LeftsideHead And oHeadSegs(k).EndPoint.Y <> oHeadSegs(k).StartPoint.Y Then
                                oHeadSegs(j).EndPoint.X = CenterMullMidX
                                oHeadSegs(j).EndPoint.Y = CenterLeftMullWidHeight
                                oHeadSegs(j).EndCutAngle = oHeadSegs(k).EndCutAngle
                                oHeadSegs(j).JoineryEndAngle = oHeadSegs(k).JoineryEndAngle
                                oHeadSegs(j).LineSeg.EndX = CenterMullMidX
                                oHeadSegs(j).LineSeg.EndY = CenterLeftMullWidHeight
                                ' The length is the hypotenuse from X 0 to the mull's mid X and
                                ' from Leftadd up to the center height. For example, mid X 30,
                                ' height 50 and Leftadd 10 give sqrt(30² + 40²) = 50.
                                Dim dblbase As Single = CenterMullMidX
                                Dim dblheight As Single = CenterLeftMullWidHeight - Leftadd
                                Dim dblLen As Single = System.Math.Sqrt(System.Math.Pow(dblbase, 2.0) + System.Math.Pow(dblheight, 2.0))
                                oHeadSegs(j).CompLength = dblLen

                                completeList.Add(oHeadSegs(j))
                                Exit For
                            End If
                        Next
                    End If
                    If j = oHeadSegs.Length - 1 Then
                        For k = 0 To UBound(oHeadSegs) 'find the head start point:
                            ' The last segment mirrors segment 0: its start moves to the center
                            ' point, and it borrows the start angles of the first sloped segment
                            ' starting at RightsideHead. If no segment matches, the last segment
                            ' is not added.
                            If oHeadSegs(k).StartPoint.Y = RightsideHead And oHeadSegs(k).StartPoint.Y <> oHeadSegs(k).EndPoint.Y Then
                                oHeadSegs(j).StartPoint.X = CenterMullMidX
                                oHeadSegs(j).StartPoint.Y = CenterLeftMullWidHeight
                                oHeadSegs(j).StartCutAngle = oHeadSegs(k).StartCutAngle
                                oHeadSegs(j).JoineryStartAngle = oHeadSegs(k).JoineryStartAngle
                                oHeadSegs(j).LineSeg.StartX = CenterMullMidX
                                oHeadSegs(j).LineSeg.StartY = CenterLeftMullWidHeight
                                ' The base runs from the mull's mid X to the right window's far
                                ' edge. For example, RightMullWidWidth 70, mid X 30, height 50 and
                                ' Rightadd 20 give sqrt(40² + 30²) = 50.
                                Dim dblbase As Single = RightMullWidWidth - CenterMullMidX
                                Dim dblheight As Single = CenterLeftMullWidHeight - Rightadd
                                Dim dblLen As Single = System.Math.Sqrt(System.Math.Pow(dblbase, 2.0) + System.Math.Pow(dblheight, 2.0))
                                oHeadSegs(j).CompLength = dblLen

                                completeList.Add(oHeadSegs(j))
                                Exit For
                            End If
                        Next
                    End If
                Next
            End If
        Else  'this bug is only happen to the Head Wid for the One Heads.
            If IsRadiusHead Then
                Dim NewCompSegs(UBound(oHeadSegs)) As CompSegment
                Dim TotalLength As Single = 0.0

                ' TotalLength accumulates the CompLength of every head segment before the list is
                ' built.
                For j As Integer = 0 To UBound(oHeadSegs)
                    TotalLength = TotalLength + oHeadSegs(j).CompLength
                Next
                For j As Integer = 0 To UBound(oHeadSegs)
                    TotalLength = TotalLength + If((oHeadSegs(j).CompLength = TotalLength), True, False)
                    completeList.Add(oHeadSegs(j))
                    Exit For
                Next
            End If
        End If

        Return completeList.ToArray
    End Function


End Class
