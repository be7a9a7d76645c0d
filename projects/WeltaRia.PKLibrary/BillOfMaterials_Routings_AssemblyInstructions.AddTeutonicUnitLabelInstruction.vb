' Attaches name/value instructions to the assemblies and parts of a window's multilevel bill of
' materials, and resolves a vinyl frame-head profile through chained attribute lookups. Each
' routine reads only from the window and writes only to the assembly it is given, so the routines
' share no state. The label routine walks the whole assembly tree, while the geometric-angle and
' radius routines add entries to one assembly in a fixed order. The radius routine also reads
' angle instructions that must already sit on the frame-head part, so those have to be added
' before it runs.
Imports WeltaRia.PK200
Imports WeltaRia
Imports TormeVex
Imports System.Data.SqlClient
Imports System.Math

Partial Class BillOfMaterials_Routings_AssemblyInstructions
    Inherits VSAPKLibrary

#Region " Add Assembly Instructions "

#Region "Teutonic Windows"
    ''' <summary>
    ''' Walks the assembly tree depth-first. Every node whose name is not exactly "Unit" gets a
    ''' "Teutonic Unit Label" instruction. The "Unit" test skips only that node's own instruction,
    ''' so its children are still visited and labelled.
    ''' </summary>
    Private Sub AddTeutonicUnitLabelInstruction(ByVal common As VSACommon, ByVal oWindow As AWindow, ByVal oAssembly As MultilevelBom)

        ' Taken fresh from the window on every recursive call, so the "Frame " rewrite below never
        ' leaks into sibling or child assemblies.
        Dim VisualIndicator As String = oWindow.VisualIndicator.ToString

        'Add the instruction to every assembly except the top level "Unit" assembly
        If (oAssembly.Name = "Unit") = False Then
            If (oAssembly.Name = "Frame") Then
                ' An empty indicator stays empty on a Frame node instead of becoming "Frame " plus
                ' the designation.
                If VisualIndicator.Length > 0 Then

                    ' Routing the cast through Object lets the compiler accept it, but it throws
                    ' InvalidCastException at run time if the window object is not actually a
                    ' Window.
                    VisualIndicator = "Frame " & CSSharedFunctions.CustomString("ReturnUnitDesignation_CommonFrame", Nothing, DirectCast(CObj(oWindow), Window))
                End If
            End If
            ' The value added here is the plain indicator for ordinary nodes and the rebuilt
            ' "Frame ..." text only for nodes named "Frame".
            AddNewAssemblyInstruction(oAssembly, "Teutonic Unit Label", VisualIndicator)
        End If

        'Now recurse through all sub assemblies
        For Each subAssembly As MultilevelBom In oAssembly
            ' Recursion depth equals the depth of the tree. A leaf assembly has nothing to
            ' enumerate, so the recursion ends there.
            AddTeutonicUnitLabelInstruction(common, oWindow, subAssembly)
        Next
    End Sub


#End Region
#Region "Vinyl"

    ''' <summary>
    ''' Resolves a frame-head value in three steps. First it looks up group 237 with a
    ''' series-and-product key to get a frame-head key. Next it queries group 215 for that key's
    ''' Attr2. Last it looks up group 215 again, using the frame-head key, the Attr2 value and a
    ''' colour key. The result of that last lookup is returned unchanged.
    ''' </summary>
    Private Function GetFrameProfile_VinylPurchasedUnits(ByVal common As VSACommon, ByVal oWindow As AWindow, ByVal oAssembly As MultilevelBom) As String
        Dim framehead As String = ""
        Dim SeriesStartStr As String = oWindow.SeriesName
        ' The Unit/Model answer is read only to detect the narrow-profile variant below.
        Dim winStorm As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Model", True, "")
        Dim winproduct As String = CSSharedFunctions.CustomString("ReturnWindowProductName", Nothing, DirectCast(CObj(oWindow), Window))

        Dim winExterior As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Species-Finish-Color", "Exterior Color", True, "")
        Dim winInterior As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Species-Finish-Color", "Interior Finish", True, "")
        Dim winInteriorColor As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Species-Finish-Color", "Interior Color", True, "")

        Dim Basestr As String

        Dim Key1 As String
        Dim Key2 As String
        Dim Key3 As String
        Dim key4 As String
        Dim key5 As String
        Dim key6 As String

        ' For example, series "Windquest Series" with product P gives "Windquest Series-P" before
        ' any suffix is appended.
        Key1 = SeriesStartStr & "-" & winproduct
        key4 = "Frame"
        key5 = ""

        ' Both conditions are exact, case-sensitive string tests. Any other series, or a model not
        ' ending in that text, keeps the plain key.
        If SeriesStartStr = "Windquest Series" And winStorm.EndsWith("Narrow Profile") Then

            ' Continuing the example, the key becomes "Windquest Series-P-Narrow Profile".
            Key1 = Key1 & "-Narrow Profile"

        End If

        ' The frame-head key returned here drives both lookups that follow, so an unmatched key
        ' carries straight through to them.
        Key3 = CommonConstants.PK_LookupAttribute(oWindow, "237", Key1, key4, "Frame-Head")


        ' Apostrophes are doubled so that a key containing one stays inside the quoted SQL
        ' literal.
        Basestr = "SELECT AttrValue, Attr2 FROM Attributes WHERE GroupID = 215 AND Attr1 = '" & Key3.Replace("'", "''") & "'"
        ' Asks DataLookupAttr for the Attr2 column of the row whose Attr1 equals the frame-head
        ' key.
        key6 = DataLookupAttr(Basestr, "Attr2")
        ' The variables are reused for the final lookup: the frame-head key becomes the first key
        ' and its Attr2 becomes the second.
        Key1 = Key3
        Key2 = key6

        ' The colour key starts as the exterior colour alone, for example "White".
        key5 = winExterior
        ' Only the exact finish "Interior Laminate" appends the interior colour, turning "White"
        ' into "White/Oak" when the interior colour is "Oak".
        If winInterior = "Interior Laminate" Then
            key5 = key5 & "/" & winInteriorColor
        End If
        ' The value returned by this last lookup is the function's result.
        framehead = CommonConstants.PK_LookupAttribute(oWindow, "215", Key1, Key2, key5)

        Return framehead
    End Function


#End Region

#Region "Geo Angle Report Values"

    ''' <summary>
    ''' Adds angle instructions for angled shapes. The Geo A and Geo B angles are read from custom
    ''' values, and each is halved for its bisect entry. An inverted unit swaps which angle feeds
    ''' which label. Shapes not listed in the Select add nothing.
    ''' </summary>
    Private Sub AddGeoAngleInstructions(ByVal Common As VSACommon, ByVal oWindow As AWindow, ByVal oAssembly As MultilevelBom)

        'Unit face information comes from the WINDOW sort face (ie O/A FACE) not the Partslist (ie A/O FACE)

        Dim ZeroAngle As Single = 0

        ' Geo A is called lead and Geo B is called follow throughout the rest of this method.
        Dim leadAngle As Single = CSSharedFunctions.CustomValue("GetGeometricAngleA", Common, DirectCast(CObj(oWindow), Window))
        Dim followAngle As Single = CSSharedFunctions.CustomValue("GetGeometricAngleB", Common, DirectCast(CObj(oWindow), Window))

        ' Both angles are rounded to the nearest 0.01 here, so every instruction below receives
        ' these rounded values; for example, 36.8699 becomes 36.87.
        leadAngle = GeneralMath.Round(leadAngle, 0.01F, GeneralMath.RoundDirection.Nearest)
        followAngle = GeneralMath.Round(followAngle, 0.01F, GeneralMath.RoundDirection.Nearest)

        ' The halving happens after rounding, so 36.87 passes 18.435 on to
        ' RoundGeoPartCutAngleName.
        Dim leadFrameAngle As Single = RoundGeoPartCutAngleName(leadAngle / 2)
        Dim followFrameAngle As Single = RoundGeoPartCutAngleName(followAngle / 2)

        ' Only the exact answer "Yes" selects the inverted branches. An empty answer, or any other
        ' text, is treated as not inverted.
        Dim InvertedUnit As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Inverted Unit", True, "")
        Dim sortFace As String = oWindow.Facing.ToString()

        Dim oInstruction1 As MultilevelBomInstruction
        Dim oInstruction2 As MultilevelBomInstruction
        Dim oInstruction3 As MultilevelBomInstruction

        Dim oInstruction4 As MultilevelBomInstruction
        Dim oInstruction5 As MultilevelBomInstruction
        Dim oInstruction6 As MultilevelBomInstruction
        Dim oInstruction7 As MultilevelBomInstruction
        Dim oInstruction8 As MultilevelBomInstruction
        Dim oInstruction9 As MultilevelBomInstruction

        Dim oInstruction10 As MultilevelBomInstruction
        Dim oInstruction11 As MultilevelBomInstruction
        Dim oInstruction12 As MultilevelBomInstruction
        Dim oInstruction13 As MultilevelBomInstruction
        Dim oInstruction14 As MultilevelBomInstruction
        Dim oInstruction15 As MultilevelBomInstruction

        Dim oInstruction16 As MultilevelBomInstruction
        Dim oInstruction17 As MultilevelBomInstruction
        Dim oInstruction18 As MultilevelBomInstruction
        Dim oInstruction19 As MultilevelBomInstruction
        Dim oInstruction20 As MultilevelBomInstruction
        Dim oInstruction21 As MultilevelBomInstruction
        Dim oInstruction22 As MultilevelBomInstruction

        Dim oInstruction23 As MultilevelBomInstruction
        Dim oInstruction24 As MultilevelBomInstruction
        Dim oInstruction25 As MultilevelBomInstruction
        Dim oInstruction26 As MultilevelBomInstruction
        Dim oInstruction27 As MultilevelBomInstruction
        Dim oInstruction28 As MultilevelBomInstruction
        Dim oInstruction29 As MultilevelBomInstruction
        Dim oInstruction30 As MultilevelBomInstruction
        Dim oInstruction31 As MultilevelBomInstruction

        ' Instructions are appended in the order written in each branch, and that order is the
        ' order they appear on the assembly.
        Select Case oWindow.Shape
            Case WindowTypes.RightTriangleLeft, WindowTypes.RightTriangleRight, WindowTypes.RightTrapezoidLeft, WindowTypes.RightTrapezoidRight

                ' When not inverted, angle B feeds the side/hypotenuse and short-leg entries, and
                ' angle A feeds the head/hypotenuse and peak entries.
                If InvertedUnit <> "Yes" Then
                    'Option A 
                    '1 Sill/Side Angle = 90 Degrees 
                    '2 Side/Hyp Angle = (Will pull the unrounded value from Geo Angle ‘B’) 
                    '3 Head/Hyp Angle = (Will pull the unrounded value from Geo Angle ‘A’) 
                    '4 Short Leg Bi-Sect Angle = GeoAngleB2 (Will round to the nearest hundredth) 
                    '5 Peak Bi-Sect Angle = GeoAngleA2 (Will round to the nearest hundredth) 

                    oInstruction1 = New MultilevelBomInstruction("Sill/Side Angle", "90 Degress")
                    ' Appending a number to text formats the Single with the current culture, so
                    ' the decimal separator in every angle string depends on locale.
                    oAssembly.Instructions.Add(oInstruction1)

                    oInstruction2 = New MultilevelBomInstruction("Side/Hypotenuse Angle", followAngle & " Degrees")
                    oAssembly.Instructions.Add(oInstruction2)

                    oInstruction3 = New MultilevelBomInstruction("Head/Hypotenuse Angle", leadAngle & " Degrees")
                    oAssembly.Instructions.Add(oInstruction3)

                    oInstruction4 = New MultilevelBomInstruction("Short Leg Bisect Angle", followFrameAngle & " Degrees")
                    oAssembly.Instructions.Add(oInstruction4)

                    oInstruction5 = New MultilevelBomInstruction("Peak Leg Bisect Angle", leadFrameAngle & " Degrees")
                    oAssembly.Instructions.Add(oInstruction5)

                Else  'Inverted
                    '1 Sill/Side Angle = 90 Degrees 
                    '2 Sill/Hyp Angle = (Will pull the unrounded value from Geo Angle ‘A’) 
                    '3 Head/Side Angle = 90 Degrees 
                    '4 Head/Hyp Angle = (Will pull the unrounded value from Geo Angle ‘B’) 
                    '5 Short Leg Bi-Sect Angle = GeoAngleA2 (Will round to the nearest hundredth) 
                    '6 Peak Leg Bi-Sect Angle = GeoAngleB2 (Will round to the nearest hundredth) 

                    oInstruction6 = New MultilevelBomInstruction("Sill/Side Angle", "90 Degress")
                    ' The inverted form adds six entries instead of five. It includes a second
                    ' fixed 90-degree Head/Side entry, and it swaps A and B relative to the
                    ' non-inverted branch.
                    oAssembly.Instructions.Add(oInstruction6)

                    oInstruction7 = New MultilevelBomInstruction("Sill/Hypotenuse Angle", leadAngle & " Degrees")
                    oAssembly.Instructions.Add(oInstruction7)

                    oInstruction8 = New MultilevelBomInstruction("Head/Side Angle", "90 Degress")
                    oAssembly.Instructions.Add(oInstruction8)

                    oInstruction9 = New MultilevelBomInstruction("Head/Hypotenuse Angle", followAngle & " Degrees")
                    oAssembly.Instructions.Add(oInstruction9)

                    oInstruction10 = New MultilevelBomInstruction("Short Leg Bisect Angle", leadFrameAngle & " Degrees")
                    oAssembly.Instructions.Add(oInstruction10)

                    oInstruction11 = New MultilevelBomInstruction("Peak Leg Bisect Angle", followFrameAngle & " Degrees")
                    oAssembly.Instructions.Add(oInstruction11)

                End If

            ' A plain right triangle uses the same A/B pairing as the group above, but its bisect
            ' labels are "Sill Bisect" and "Peak Bisect". Its inverted form has no Head/Side
            ' entry.
            Case WindowTypes.RightTriangle

                If InvertedUnit <> "Yes" Then
                    '1 Sill/Side Angle = 90 Degrees 
                    '2 Side/Hyp Angle = (Will pull the unrounded value from Geo Angle ‘B’) 
                    '3 Head/Hyp Angle = (Will pull the unrounded value from Geo Angle ‘A’) 
                    '4 Sill Bisect Angle = GeoAngleB2 (Will round to the nearest hundredth) 
                    '5 Peak Bisect Angle = GeoAngleA2 (Will round to the nearest hundredth) 

                    '1 Sill/Side Angle = 90 Degrees 
                    '2 Side/Hypotenuse Angle = (Will pull the unrounded value from Geo Angle ‘B’)
                    oInstruction12 = New MultilevelBomInstruction("Sill/Side Angle", "90 Degress")
                    ' The non-inverted right triangle adds five entries in the same order as the
                    ' group above, with "Sill Bisect" in place of "Short Leg Bisect".
                    oAssembly.Instructions.Add(oInstruction12)

                    oInstruction13 = New MultilevelBomInstruction("Side/Hypotenuse Angle", followAngle & " Degrees")
                    oAssembly.Instructions.Add(oInstruction13)

                    oInstruction14 = New MultilevelBomInstruction("Head/Hypotenuse Angle", leadAngle & " Degrees")
                    oAssembly.Instructions.Add(oInstruction14)

                    oInstruction15 = New MultilevelBomInstruction("Sill Bisect Angle", followFrameAngle & " Degrees")
                    oAssembly.Instructions.Add(oInstruction15)

                    '5 Peak Bisect Angle = GeoAngleA2 (Will round to the nearest hundredth) 
                    oInstruction16 = New MultilevelBomInstruction("Peak Bisect Angle", leadFrameAngle & " Degrees")
                    oAssembly.Instructions.Add(oInstruction16)

                Else   'Inverted
                    '1 Sill/Side Angle = 90 Degrees 
                    '2 Sill/Hyp Angle = (Will pull the unrounded value from Geo Angle ‘A’) 
                    '3 Head/Hyp Angle = (Will pull the unrounded value from Geo Angle ‘B’) 
                    '4 Sill Bisect Angle = GeoAngleA2 (Will round to the nearest hundredth) 
                    '5 Peak Bisect Angle = GeoAngleB2 (Will round to the nearest hundredth) 

                    oInstruction17 = New MultilevelBomInstruction("Sill/Side Angle", "90 Degress")
                    oAssembly.Instructions.Add(oInstruction17)

                    oInstruction18 = New MultilevelBomInstruction("Sill/Hypotenuse Angle", leadAngle & " Degrees")
                    oAssembly.Instructions.Add(oInstruction18)

                    oInstruction19 = New MultilevelBomInstruction("Head/Hypotenuse Angle", followAngle & " Degrees")
                    oAssembly.Instructions.Add(oInstruction19)

                    oInstruction20 = New MultilevelBomInstruction("Sill Bisect Angle", leadFrameAngle & " Degrees")
                    oAssembly.Instructions.Add(oInstruction20)

                    oInstruction21 = New MultilevelBomInstruction("Peak Bisect Angle", followFrameAngle & " Degrees")
                    oAssembly.Instructions.Add(oInstruction21)

                End If

            ' These shapes get no fixed 90-degree entry, so each branch adds exactly four
            ' instructions.
            Case WindowTypes.IsoscelesTriangle, WindowTypes.TriangleLeft, WindowTypes.TriangleRight

                If InvertedUnit <> "Yes" Then

                    '1 Sill/Hypotenuse Angle = (Will pull the unrounded value from Geo Angle 'B') 
                    '2 Head/Hypotenuse Angle = (Will pull the unrounded value from Geo Angle 'A') 
                    '3 Sill Bisect Angle = GeoAngleB2 (Will round to the nearest hundredth) 
                    '4 Peak Bisect Angle = GeoAngleA2 (Will round to the nearest hundredth) 

                    oInstruction22 = New MultilevelBomInstruction("Sill/Hypotenuse Angle", followAngle & " Degrees")
                    ' When not inverted, B feeds the sill entries and A feeds the head and peak
                    ' entries; the inverted branch swaps them.
                    oAssembly.Instructions.Add(oInstruction22)

                    oInstruction23 = New MultilevelBomInstruction("Head/Hypotenuse Angle", leadAngle & " Degrees")
                    oAssembly.Instructions.Add(oInstruction23)

                    oInstruction24 = New MultilevelBomInstruction("Sill Bisect Angle", followFrameAngle & " Degrees")
                    oAssembly.Instructions.Add(oInstruction24)

                    oInstruction25 = New MultilevelBomInstruction("Peak Bisect Angle", leadFrameAngle & " Degrees")
                    oAssembly.Instructions.Add(oInstruction25)

                Else

                    '1 Sill/Hypotenuse Angle = (Will pull the unrounded value from Geo Angle 'A') 
                    '2 Head/Hypotenuse Angle = (Will pull the unrounded value from Geo Angle 'B') 
                    '3 Sill Bisect Angle = GeoAngleA2 (Will round to the nearest hundredth) 
                    '4 Peak Bisect Angle = GeoAngleB2 (Will round to the nearest hundredth) 

                    oInstruction26 = New MultilevelBomInstruction("Sill/Hypotenuse Angle", leadAngle & " Degrees")
                    oAssembly.Instructions.Add(oInstruction26)

                    oInstruction27 = New MultilevelBomInstruction("Head/Hypotenuse Angle", followAngle & " Degrees")
                    oAssembly.Instructions.Add(oInstruction27)

                    oInstruction28 = New MultilevelBomInstruction("Sill Bisect Angle", leadFrameAngle & " Degrees")
                    oAssembly.Instructions.Add(oInstruction28)

                    oInstruction29 = New MultilevelBomInstruction("Peak Bisect Angle", followFrameAngle & " Degrees")
                    oAssembly.Instructions.Add(oInstruction29)

                End If

            ' The octagon has no inverted branch. Whatever the Inverted Unit answer is, it gets
            ' the same two entries, both driven by angle A alone.
            Case WindowTypes.Octagon

                '1 Sill/Side Angle = (Will pull the unrounded value from Geo Angle 'A') 
                '2 Frame Bisect Angle = GeoAngleA2 (Will round to the nearest hundredth) 

                oInstruction30 = New MultilevelBomInstruction("Sill/Side Angle", CStr(leadAngle))
                ' This value is the bare number from CStr, with no " Degrees" suffix, unlike the
                ' other angle entries.
                oAssembly.Instructions.Add(oInstruction30)

                oInstruction31 = New MultilevelBomInstruction("Frame Bisect Angle", leadFrameAngle & " Degrees")
                oAssembly.Instructions.Add(oInstruction31)

        End Select

    End Sub

#End Region

#Region "Radius"

    ''' <summary>
    ''' Appends radius data to the assembly in this order: short side and climb, each in decimal and
    ''' fractional inches; saw-climb instructions on frame-head parts of quarter shapes; arc length;
    ''' radius; a bisect angle copied from a frame-head part; and finally nine post drops. The
    ''' short-side, climb, saw-climb and radius blocks each depend on their dimension being present,
    ''' while arc length is always added.
    ''' </summary>
    Private Sub AddRadiusAngleInstructions(ByVal Common As VSACommon, ByVal oWindow As AWindow, ByVal oAssembly As MultilevelBom)

        ' Read up front because a FenTech unit skips the post-drop block at the end.
        Dim isFenTechUnit As Boolean = CSSharedFunctions.CC_IsFenTechUnit(DirectCast(CObj(oWindow), Window))

        ' Frame Short Side is XL character limit 1 or Fenetre
        Dim shortHead As Dimension = oWindow.Dimensions("Frame Short Side")
        ' A missing dimension skips the short side, the climb and the saw climb, because the
        ' saw-climb check sits inside this block.
        If Not shortHead Is Nothing Then
            ' Rounded up to the next 1/16 inch; for example, 24.01 becomes 24.0625.
            Dim window_height_no_jamb As Single = GeneralMath.Round(shortHead.Value, 0.0625F, GeneralMath.RoundDirection.Up)
            If window_height_no_jamb > 0 Then
                Dim oFrameRadiusInstruction As MultilevelBomInstruction = New MultilevelBomInstruction("Frame Short Side", CStr(window_height_no_jamb))
                oAssembly.Instructions.Add(oFrameRadiusInstruction)
                ' The fraction uses 1/64 steps rounded to nearest, and a double-quote inch mark is
                ' appended after it.
                Dim winHeightNoJambInstruction_Fraction As String = GeneralMath.ConvertDecimalToFraction(window_height_no_jamb, 1 / 64, GeneralMath.RoundDirection.Nearest) & """"
                ' If the converter returns an empty string, the value is only the appended quote,
                ' which is replaced by 0".
                If winHeightNoJambInstruction_Fraction = """" Then
                    winHeightNoJambInstruction_Fraction = "0"""
                End If
                Dim oWinHeightNoJambInstruction_Fraction As MultilevelBomInstruction = New MultilevelBomInstruction("Frame Short Side (Fractional Inches)", winHeightNoJambInstruction_Fraction)
                oAssembly.Instructions.Add(oWinHeightNoJambInstruction_Fraction)
                ' The climb is the overall height minus the unrounded short side, rounded up to
                ' 1/16. For example, height 36 and short side 24.01 give 11.99, which becomes 12.
                Dim climb As Single = GeneralMath.Round(oWindow.Height - shortHead.Value, 0.0625F, GeneralMath.RoundDirection.Up)
                Dim oWindowHeightJamb As MultilevelBomInstruction = New MultilevelBomInstruction("Climb", CStr(climb))
                oAssembly.Instructions.Add(oWindowHeightJamb)
                Dim winHeightJambInstruction_Fraction As String = GeneralMath.ConvertDecimalToFraction(climb, 1 / 64, GeneralMath.RoundDirection.Nearest) & """"
                Dim oWinHeightJambInstruction_Fraction As MultilevelBomInstruction = New MultilevelBomInstruction("Climb (Fractional Inches)", winHeightJambInstruction_Fraction)
                oAssembly.Instructions.Add(oWinHeightJambInstruction_Fraction)
            End If

            ' Saw Climb - QA found 1/2 Circle CheckShop units do not need climb
            If (oWindow.Shape.ToString.Contains("Quarter")) Then
                ' Rounded to the nearest 1/16, not up like the other lengths. This block runs only
                ' when the shape's enum name contains "Quarter", so renaming the enum members
                ' changes which units get it.
                Dim climbLength As Single = CSng(GetClimbDistanceFromChordLength(oWindow))
                climbLength = GeneralMath.Round(climbLength, 0.0625F, GeneralMath.RoundDirection.Nearest)
                ' A zero or negative climb, or the lack of a child assembly named "Frame", adds
                ' nothing. The Nothing test is what keeps the .Parts access below from failing.
                If climbLength > 0 AndAlso Not oAssembly("Frame") Is Nothing Then
                    ' Every part whose description contains "Frame Head" gets its own Saw Climb
                    ' instruction, not just the first such part.
                    For Each frameHeadPart As MultilevelBomPart In oAssembly("Frame").Parts
                        If frameHeadPart.Description.Contains("Frame Head") Then
                            AddNewPartInstruction(frameHeadPart, "Saw Climb", CStr(climbLength))
                        End If
                    Next
                End If
            End If

        End If
        ' The common object is taken from the window's ParentCommon rather than from the Common
        ' parameter.
        Dim arc_length As Single = CSSharedFunctions.CustomValue("GetRadiusArcLength", DirectCast(CObj(oWindow.ParentCommon), VSACommon), DirectCast(CObj(oWindow), Window))

        ' Rounded up to 1/16, and added even when the arc length is zero.
        arc_length = GeneralMath.Round(arc_length, 0.0625F, GeneralMath.RoundDirection.Up)
        Dim oArcLen As MultilevelBomInstruction = New MultilevelBomInstruction("Frame Arc Length", CStr(arc_length))

        oAssembly.Instructions.Add(oArcLen)

        Dim arcLengthInstruction_Fraction As String = GeneralMath.ConvertDecimalToFraction(arc_length, 1 / 64, GeneralMath.RoundDirection.Nearest) & """"
        Dim oArcLengthInstruction_Fraction As MultilevelBomInstruction = New MultilevelBomInstruction("Frame Arc Length (Fractional Inches)", arcLengthInstruction_Fraction)
        oAssembly.Instructions.Add(oArcLengthInstruction_Fraction)

        ' Frame Radius is CH only
        Dim radius As Single = 0.0F
        ' The unrounded value is kept in radius for the post-drop maths. If the dimension is
        ' missing, radius stays 0, which turns the post drops off.
        Dim dim_frameRadius As Dimension = oWindow.Dimensions("Frame Radius")
        If Not dim_frameRadius Is Nothing Then
            radius = CSng(dim_frameRadius.Value)
            ' The instruction shows the radius rounded up to 1/16, while the drops below use the
            ' raw value rounded to one decimal.
            Dim roundedRadius As Single = GeneralMath.Round(CSng(dim_frameRadius.Value), 0.0625F, GeneralMath.RoundDirection.Up) '1/16
            Dim oFrameRadius As MultilevelBomInstruction = New MultilevelBomInstruction("Frame Radius", CStr(roundedRadius))
            oAssembly.Instructions.Add(oFrameRadius)
            Dim radiusInstruction_Fraction As String = GeneralMath.ConvertDecimalToFraction(roundedRadius, 1 / 64, GeneralMath.RoundDirection.Nearest) & """"
            Dim oRadiusInstruction_Fraction As MultilevelBomInstruction = New MultilevelBomInstruction("Frame Radius (Fractional Inches)", radiusInstruction_Fraction)
            oAssembly.Instructions.Add(oRadiusInstruction_Fraction)
        End If

        'Frame Bisect Angle
        Dim bisectAngle As String = ""
        ' Finds the first child named "Frame", then the first of its parts whose description
        ' contains both "Frame" and "Head". It copies the value of that part's first instruction
        ' whose name contains "Angle" and whose value is not exactly "45".
        For Each unitBom As MultilevelBom In oAssembly
            If unitBom.Name = "Frame" Then
                For Each framePartBom As MultilevelBomPart In unitBom.Parts
                    If framePartBom.Description.Contains("Frame") And framePartBom.Description.Contains("Head") Then
                        For Each instruction As MultilevelBomInstruction In framePartBom.Instructions
                            ' The comparison is an exact string test, so a value such as "45.0" is
                            ' not excluded.
                            If instruction.Name.Contains("Angle") And (Not instruction.Value = "45") Then
                                bisectAngle = instruction.Value
                                Exit For
                            End If
                        Next
                        ' The search stops at the first matching part even if no qualifying angle
                        ' was found on it, so a later frame-head part is never examined.
                        Exit For
                    End If
                Next
                Exit For
            End If
        Next

        ' The copied value is used verbatim, with " Degrees" appended. If nothing was found, no
        ' entry is added.
        If Not bisectAngle = "" Then
            Dim instruction As MultilevelBomInstruction = New MultilevelBomInstruction("Frame Bisect Angle", bisectAngle & " Degrees")
            oAssembly.Instructions.Add(instruction)
        End If

        ' Frames Across the Facets information.
        If Not oWindow.ParentWindowset Is Nothing AndAlso oWindow.ParentWindowset.DisplayName.Contains("Circle") Then
            ' Prev = PK1230_CreateParts.cs : ZeroAngle portion
            ' Moved code up to 1029 layer to add instructions in correct order
            Exit Sub
        ElseIf radius > 0 And Not isFenTechUnit Then
            'Code added per WLSA-1017

            'variables used to store the calculations
            Dim Radius_1Drop As Single
            ' The post-drop block runs only when the window's windowset display name does not
            ' contain "Circle", the radius is positive, and the unit is not FenTech. A circle
            ' windowset leaves the method right after the bisect angle.
            Dim Radius_2Drop As Single
            Dim Radius_3Drop As Single
            Dim Radius_4Drop As Single
            Dim Radius_5Drop As Single
            Dim Radius_6Drop As Single
            Dim Radius_7Drop As Single
            Dim Radius_8Drop As Single
            Dim Radius_9Drop As Single

            'this variable represents the radius less the frame allowance, which is what we base
            'the trigonomic functions on
            Dim Half_Radius As Single
            ' The raw radius is rounded to one decimal, then 3.406 (1.906 + 1.5) is subtracted.
            ' For example, 40.03 becomes 40.0 and then 36.594.
            Half_Radius = System.Math.Round(radius, 1) - (1.906 + 1.5)

            'nine trigonomic functions used to determine the arcs of 9 radii spaced 8"
            'apart from one another around the radius
            Dim Arc_1 As Single
            Dim Arc_2 As Single
            Dim Arc_3 As Single
            Dim Arc_4 As Single
            Dim Arc_5 As Single
            Dim Arc_6 As Single
            Dim Arc_7 As Single
            Dim Arc_8 As Single
            Dim Arc_9 As Single

            ' Each argument c/(2R) uses chord c = 16n for n = 0..8, which places post n at a
            ' horizontal offset of 8n from the top of the arc. An offset larger than Half_Radius
            ' makes Math.Asin return NaN for that post.
            Arc_1 = 2 * System.Math.Asin(0 / (2 * Half_Radius))
            Arc_2 = 2 * System.Math.Asin(16 / (2 * Half_Radius))
            Arc_3 = 2 * System.Math.Asin(32 / (2 * Half_Radius))
            Arc_4 = 2 * System.Math.Asin(48 / (2 * Half_Radius))
            Arc_5 = 2 * System.Math.Asin(64 / (2 * Half_Radius))
            Arc_6 = 2 * System.Math.Asin(80 / (2 * Half_Radius))
            Arc_7 = 2 * System.Math.Asin(96 / (2 * Half_Radius))
            Arc_8 = 2 * System.Math.Asin(112 / (2 * Half_Radius))
            Arc_9 = 2 * System.Math.Asin(128 / (2 * Half_Radius))

            Dim Arc_full_1 As Single
            Dim Arc_full_2 As Single
            Dim Arc_full_3 As Single
            Dim Arc_full_4 As Single
            Dim Arc_full_5 As Single
            Dim Arc_full_6 As Single
            Dim Arc_full_7 As Single
            Dim Arc_full_8 As Single
            Dim Arc_full_9 As Single

            ' The Arc_full values are arc lengths, computed as radius times the central angle in
            ' radians.
            Arc_full_1 = Half_Radius * Arc_1
            Arc_full_2 = Half_Radius * Arc_2
            Arc_full_3 = Half_Radius * Arc_3
            Arc_full_4 = Half_Radius * Arc_4
            Arc_full_5 = Half_Radius * Arc_5
            Arc_full_6 = Half_Radius * Arc_6
            Arc_full_7 = Half_Radius * Arc_7
            Arc_full_8 = Half_Radius * Arc_8
            Arc_full_9 = Half_Radius * Arc_9

            'these are temporary variables used to get the Cosine length for the Radii segments
            Dim Radius_1A_temp As Single
            Dim Radius_2A_temp As Single
            Dim Radius_3A_temp As Single
            Dim Radius_4A_temp As Single
            Dim Radius_5A_temp As Single
            Dim Radius_6A_temp As Single
            Dim Radius_7A_temp As Single
            Dim Radius_8A_temp As Single
            Dim Radius_9A_temp As Single

            ' Each result equals √(R² − (8n)²), where R is Half_Radius. The drop computed next is
            ' therefore R minus this value, the vertical sag of the arc at each post.
            Radius_1A_temp = Half_Radius * System.Math.Cos(Arc_1 / 2)
            Radius_2A_temp = Half_Radius * System.Math.Cos(Arc_2 / 2)
            Radius_3A_temp = Half_Radius * System.Math.Cos(Arc_3 / 2)
            Radius_4A_temp = Half_Radius * System.Math.Cos(Arc_4 / 2)
            Radius_5A_temp = Half_Radius * System.Math.Cos(Arc_5 / 2)
            Radius_6A_temp = Half_Radius * System.Math.Cos(Arc_6 / 2)
            Radius_7A_temp = Half_Radius * System.Math.Cos(Arc_7 / 2)
            Radius_8A_temp = Half_Radius * System.Math.Cos(Arc_8 / 2)
            Radius_9A_temp = Half_Radius * System.Math.Cos(Arc_9 / 2)

            'this is the vertical drop for the each post 
            Radius_1Drop = Half_Radius - Radius_1A_temp
            ' With R = 36.594, post 1 sags 36.594 − √(1339.12 − 64), about 0.885. That rounds to
            ' 0.875, or 7/8 inch, at the nearest 1/16. Post 0 always sags 0.
            Radius_2Drop = Half_Radius - Radius_2A_temp
            Radius_3Drop = Half_Radius - Radius_3A_temp
            Radius_4Drop = Half_Radius - Radius_4A_temp
            Radius_5Drop = Half_Radius - Radius_5A_temp
            Radius_6Drop = Half_Radius - Radius_6A_temp
            Radius_7Drop = Half_Radius - Radius_7A_temp
            Radius_8Drop = Half_Radius - Radius_8A_temp
            Radius_9Drop = Half_Radius - Radius_9A_temp

            'Post 0 Drop
            If Radius_1Drop > -1 Then
                ' For a positive Half_Radius the drops are never negative, so the > -1 test above
                ' only filters out NaN from posts beyond the arc. Those posts are left out, and
                ' the labels that remain keep their numbers.
                Dim Radius_1Drop_Instruction_Fraction As String = GeneralMath.ConvertDecimalToFraction(Radius_1Drop, 1 / 16, GeneralMath.RoundDirection.Nearest) & """"
                ' An empty converter result, with or without the inch mark, is replaced by 0".
                If Radius_1Drop_Instruction_Fraction = "" Or Radius_1Drop_Instruction_Fraction = """" Then
                    Radius_1Drop_Instruction_Fraction = "0"""
                End If
                ' Replace removes every space in the string, not only the leading one, so a mixed
                ' number loses its internal space as well.
                If Radius_1Drop_Instruction_Fraction.StartsWith(" ") Then
                    Radius_1Drop_Instruction_Fraction = Radius_1Drop_Instruction_Fraction.Replace(" ", "")
                End If
                ' Labels count from 0, so drop variable n is published as "Post# n−1".
                Dim oRadius_1Drop As MultilevelBomInstruction = New MultilevelBomInstruction("Post# 0 Drop", Radius_1Drop_Instruction_Fraction)
                oAssembly.Instructions.Add(oRadius_1Drop)
            End If

            'Post 1 Drop
            If Radius_2Drop > -1 Then
                Dim Radius_2Drop_Instruction_Fraction As String = GeneralMath.ConvertDecimalToFraction(Radius_2Drop, 1 / 16, GeneralMath.RoundDirection.Nearest) & """"
                If Radius_2Drop_Instruction_Fraction = "" Or Radius_2Drop_Instruction_Fraction = """" Then
                    Radius_2Drop_Instruction_Fraction = "0"""
                End If
                If Radius_2Drop_Instruction_Fraction.StartsWith(" ") Then
                    Radius_2Drop_Instruction_Fraction = Radius_2Drop_Instruction_Fraction.Replace(" ", "")
                End If
                Dim oRadius_2Drop As MultilevelBomInstruction = New MultilevelBomInstruction("Post# 1 Drop", Radius_2Drop_Instruction_Fraction)
                oAssembly.Instructions.Add(oRadius_2Drop)
            End If

            ' Post 2 sits 16 inches from the top. With R = 36.594 this gives 36.594 − √(1339.12 −
            ' 256), about 3.68 inches.
            If Radius_3Drop > -1 Then
                'Post 2 Drop
                Dim Radius_3Drop_Instruction_Fraction As String = GeneralMath.ConvertDecimalToFraction(Radius_3Drop, 1 / 16, GeneralMath.RoundDirection.Nearest) & """"
                If Radius_3Drop_Instruction_Fraction = "" Or Radius_3Drop_Instruction_Fraction = """" Then
                    Radius_3Drop_Instruction_Fraction = "0"""
                End If
                If Radius_3Drop_Instruction_Fraction.StartsWith(" ") Then
                    Radius_3Drop_Instruction_Fraction = Radius_3Drop_Instruction_Fraction.Replace(" ", "")
                End If
                Dim oRadius_3Drop As MultilevelBomInstruction = New MultilevelBomInstruction("Post# 2 Drop", Radius_3Drop_Instruction_Fraction)
                oAssembly.Instructions.Add(oRadius_3Drop)
            End If

            If Radius_4Drop > -1 Then
                'Post 3 Drop
                Dim Radius_4Drop_Instruction_Fraction As String = GeneralMath.ConvertDecimalToFraction(Radius_4Drop, 1 / 16, GeneralMath.RoundDirection.Nearest) & """"
                If Radius_4Drop_Instruction_Fraction = "" Or Radius_4Drop_Instruction_Fraction = """" Then
                    Radius_4Drop_Instruction_Fraction = "0"""
                End If
                If Radius_4Drop_Instruction_Fraction.StartsWith(" ") Then
                    Radius_4Drop_Instruction_Fraction = Radius_4Drop_Instruction_Fraction.Replace(" ", "")
                End If
                Dim oRadius_4Drop As MultilevelBomInstruction = New MultilevelBomInstruction("Post# 3 Drop", Radius_4Drop_Instruction_Fraction)
                oAssembly.Instructions.Add(oRadius_4Drop)
            End If

            If Radius_5Drop > -1 Then
                'Post 4 Drop
                Dim Radius_5Drop_Instruction_Fraction As String = GeneralMath.ConvertDecimalToFraction(Radius_5Drop, 1 / 16, GeneralMath.RoundDirection.Nearest) & """"
                If Radius_5Drop_Instruction_Fraction = "" Or Radius_5Drop_Instruction_Fraction = """" Then
                    Radius_5Drop_Instruction_Fraction = "0"""
                End If
                If Radius_5Drop_Instruction_Fraction.StartsWith(" ") Then
                    Radius_5Drop_Instruction_Fraction = Radius_5Drop_Instruction_Fraction.Replace(" ", "")
                End If
                Dim oRadius_5Drop As MultilevelBomInstruction = New MultilevelBomInstruction("Post# 4 Drop", Radius_5Drop_Instruction_Fraction)
                oAssembly.Instructions.Add(oRadius_5Drop)
            End If

            If Radius_6Drop > -1 Then
                'Post 5 Drop
                Dim Radius_6Drop_Instruction_Fraction As String = GeneralMath.ConvertDecimalToFraction(Radius_6Drop, 1 / 16, GeneralMath.RoundDirection.Nearest) & """"
                If Radius_6Drop_Instruction_Fraction = "" Or Radius_6Drop_Instruction_Fraction = """" Then
                    Radius_6Drop_Instruction_Fraction = "0"""
                End If
                If Radius_6Drop_Instruction_Fraction.StartsWith(" ") Then
                    Radius_6Drop_Instruction_Fraction = Radius_6Drop_Instruction_Fraction.Replace(" ", "")
                End If
                Dim oRadius_6Drop As MultilevelBomInstruction = New MultilevelBomInstruction("Post# 5 Drop", Radius_6Drop_Instruction_Fraction)
                oAssembly.Instructions.Add(oRadius_6Drop)
            End If

            If Radius_7Drop > -1 Then
                'Post 6 Drop
                Dim Radius_7Drop_Instruction_Fraction As String = GeneralMath.ConvertDecimalToFraction(Radius_7Drop, 1 / 16, GeneralMath.RoundDirection.Nearest) & """"
                If Radius_7Drop_Instruction_Fraction = "" Or Radius_7Drop_Instruction_Fraction = """" Then
                    Radius_7Drop_Instruction_Fraction = "0"""
                End If
                If Radius_7Drop_Instruction_Fraction.StartsWith(" ") Then
                    Radius_7Drop_Instruction_Fraction = Radius_7Drop_Instruction_Fraction.Replace(" ", "")
                End If
                Dim oRadius_7Drop As MultilevelBomInstruction = New MultilevelBomInstruction("Post# 6 Drop", Radius_7Drop_Instruction_Fraction)
                oAssembly.Instructions.Add(oRadius_7Drop)
            End If

            If Radius_8Drop > -1 Then
                'Post 7 Drop
                Dim Radius_8Drop_Instruction_Fraction As String = GeneralMath.ConvertDecimalToFraction(Radius_8Drop, 1 / 16, GeneralMath.RoundDirection.Nearest) & """"
                If Radius_8Drop_Instruction_Fraction = "" Or Radius_8Drop_Instruction_Fraction = """" Then
                    Radius_8Drop_Instruction_Fraction = "0"""
                End If
                If Radius_8Drop_Instruction_Fraction.StartsWith(" ") Then
                    Radius_8Drop_Instruction_Fraction = Radius_8Drop_Instruction_Fraction.Replace(" ", "")
                End If
                Dim oRadius_8Drop As MultilevelBomInstruction = New MultilevelBomInstruction("Post# 7 Drop", Radius_8Drop_Instruction_Fraction)
                oAssembly.Instructions.Add(oRadius_8Drop)
            End If

            ' Post 8 sits 64 inches out, so it is left out whenever Half_Radius is below 64, which
            ' needs a raw radius of about 67.4 or more to avoid.
            If Radius_9Drop > -1 Then
                'Post 8 Drop
                Dim Radius_9Drop_Instruction_Fraction As String = GeneralMath.ConvertDecimalToFraction(Radius_9Drop, 1 / 16, GeneralMath.RoundDirection.Nearest) & """"
                If Radius_9Drop_Instruction_Fraction = "" Or Radius_9Drop_Instruction_Fraction = """" Then
                    Radius_9Drop_Instruction_Fraction = "0"""
                End If

                If Radius_9Drop_Instruction_Fraction.StartsWith(" ") Then
                    Radius_9Drop_Instruction_Fraction = Radius_9Drop_Instruction_Fraction.Replace(" ", "")
                End If

                ' This is the last entry added. Together with the drops above, the posts appear on
                ' the assembly in ascending order.
                Dim oRadius_9Drop As MultilevelBomInstruction = New MultilevelBomInstruction("Post# 8 Drop", Radius_9Drop_Instruction_Fraction)
                oAssembly.Instructions.Add(oRadius_9Drop)
            End If
        End If
    End Sub

#End Region


#End Region

End Class
