' Chooses profile codes and widths for extension jambs and their adapters, and decides which
' windows of a mull sub-group share one extension-jamb run. The jamb routine adjusts face and part
' widths for stepped codes, then looks up a profile in DimAttrPricing, first within a tolerance
' band around the face width and then at the next height up, and can swap some profiles for kerf
' variants. The two adapter routines fill a settings object the caller passes by reference: one
' from fixed tables keyed by code, thickness and face width, the other from the windowset's
' bend-back angles, where it also returns a lookup code and an adapter size by reference. The list
' builder grows a set of windows from a candidate list unless the unit is boxed individually, then
' reorders that set to follow the sub-group's window order.
Option Strict Off
Option Explicit On

Imports WeltaRia.PKLibrary.CommonConstants
Imports WeltaRia
Imports TormeVex
Imports WeltaRia.PK1.ClassLibrary
Imports WeltaRia.Library
Imports WeltaRia.PKLibrary.SharedLibrary
Imports ZALDETIA.Interface
Imports System.Math
Imports TormeVex.clsProductWeldGroupLink

Partial Public Class BillOfMaterials_Wrapping
    Inherits VSAPKLibrary

    ''' <summary>
    ''' Profile, FaceWidth and GroupName are reset here, but ExteriorDepthOffset is added to, so it
    ''' keeps whatever the caller already put there. strCode is passed ByVal, so remapping it below
    ''' does not reach the caller. Profile stays empty when neither query returns a row.
    ''' </summary>
    Private Sub WoodAddExtensionJambParts_GetXJBInfo(ByVal strCode As String, ByVal sJambSize As Single, ByVal sJambThickness As Single,
                                                          ByVal sXJBTolerance As Single, ByVal bAddKerf As Boolean, ByRef oXJBSettings As clsExtensionJambAndAdapterSettings)
        ' Both DimAttrPricing queries are limited to this group ID.
        Const c_GroupID As String = "31"
        Dim strSQL As String
        Dim oRow As DataRow
        Dim oTable As DataTable
        Dim sHeight As Single
        Dim strValue As String

        oXJBSettings.Profile = ""
        oXJBSettings.FaceWidth = sJambSize
        oXJBSettings.GroupName = strCode

        Dim sSteppedWidth As Single
        Dim sSteppedThickness As Single
        Dim sSteppedExteriorOffset As Single

        sSteppedExteriorOffset = 0
        sSteppedThickness = 0
        sSteppedWidth = 0

        ' Stepped codes move the exterior offset and widen the face or part width. Example with a
        ' 3.5 jamb: CS gives FaceWidth 3.5, PartWidth 3.625 and offset +0.125. CS-Stepped-S4S
        ' gives FaceWidth 3.8125, PartWidth 3.8125 and offset +0.3125. Any other code leaves all
        ' three adjustments at zero.
        Select Case strCode
            Case "CS", "DH-R"
                sSteppedThickness = 0.125
                sSteppedExteriorOffset += sSteppedThickness

            Case "CS-Stepped-S4S"
                sSteppedWidth = 0.3125
                sSteppedExteriorOffset += sSteppedWidth
                ' Both queries use the remapped code, while GroupName already holds the code as
                ' passed in.
                strCode = "CS-S4S" 'We don't support CS-Stepped-S4S in Price Pak, so we must change to CS-S4S for our code to get the correct Installation options.

            ' This code only moves the exterior offset back by 0.03125. Widths are unchanged.
            Case "VL-NoLegs"
                sSteppedExteriorOffset -= 0.03125

        End Select

        'Adjust Exterior Depth Offset
        oXJBSettings.ExteriorDepthOffset += sSteppedExteriorOffset

        'Adjust Width per Thickness; Adjust PartWidth
        'If the adapter is not being added to the XJB, then this width will be updated in the AddExensionJamb/AddAdapter Subroutines or 
        'updated to width in the AddExtensionJamb Sub as necessary
        oXJBSettings.FaceWidth += sSteppedWidth
        ' PartWidth carries the stepped thickness on top of FaceWidth. The queries below match
        ' Height against FaceWidth, not PartWidth.
        oXJBSettings.PartWidth = oXJBSettings.FaceWidth + sSteppedThickness

        'Search for Extruded first
        If sXJBTolerance > 0 Then
            ' Selects rows for this code and jamb thickness whose Height lies within FaceWidth
            ' plus or minus the tolerance, excluding the two listed heights, in ascending Height
            ' order. Example: FaceWidth 3.5 with tolerance 0.125 keeps heights from 3.375 to
            ' 3.625.
            strSQL = "SELECT AttrValue, Height FROM DimAttrPricing " &
                "WHERE GroupID = '" & c_GroupID & "' AND Code = '" & Replace(strCode, "'", "''") & "' And Width = '" & sJambThickness & "' " &
                    "And Height >= '" & oXJBSettings.FaceWidth - sXJBTolerance & "' And Height <= '" & oXJBSettings.FaceWidth + sXJBTolerance &
                    "' And Height <> '9999' And Height <> '1.8124' ORDER BY Height"

            ' oTable is cleared before each fill, so if no table comes back it stays Nothing and
            ' the loop is skipped.
            oTable = Nothing : FillAttributeDataset(strSQL, oTable)
            If Not oTable Is Nothing Then
                For Each oRow In oTable.Rows
                    If oRow Is Nothing = False Then
                        strValue = CStr(oRow.Item("AttrValue"))
                        sHeight = CSng(oRow.Item("Height"))
                        'Take the bigger one - otherwise we'll have to deal with an adapter
                        If oXJBSettings.Profile = "" OrElse sHeight = sJambSize Then
                            ' FaceWidth becomes the matched height, so the caller sees the
                            ' profile's real height. The band for this query was already fixed
                            ' when the SQL string was built.
                            oXJBSettings.Profile = strValue : oXJBSettings.FaceWidth = sHeight

                            'We have to add the adapter thickness to the jamb
                            oXJBSettings.PartWidth = oXJBSettings.FaceWidth + sSteppedThickness
                        End If
                    End If
                Next
            End If
        End If

        ' This fallback runs when the band search found nothing or was skipped. It takes the first
        ' row at or above the current FaceWidth, which is the smallest height that is not shorter.
        ' In this pass FaceWidth and PartWidth keep their adjusted values.
        If oXJBSettings.Profile = "" Then
            strSQL = "SELECT AttrValue FROM DimAttrPricing " &
                "WHERE GroupID = '" & c_GroupID & "' AND Code = '" & Replace(strCode, "'", "''") & "' And Width = '" & sJambThickness & "' " &
                "And Height >= '" & oXJBSettings.FaceWidth &
                "' ORDER BY Height"

            oTable = Nothing : FillAttributeDataset(strSQL, oTable)
            If Not oTable Is Nothing Then
                For Each oRow In oTable.Rows
                    If Not oRow Is Nothing Then
                        strValue = CStr(oRow.Item("AttrValue"))
                        'Take the bigger one - otherwise we'll have to deal with an adapter
                        oXJBSettings.Profile = strValue : Exit For
                    End If
                Next
            End If
        End If

        ' With kerf requested, five profiles are swapped for another code when the final FaceWidth
        ' is at or below a threshold: 1 for four of them and 1.375 for one. Every other profile,
        ' including an empty one, passes through unchanged. Example: 4255 with FaceWidth 0.875
        ' becomes 4276, but with 1.25 it stays 4255.
        If bAddKerf Then
            'Make this change so that we get accurate kerf dimensions. There is an issue with the Kerf dimensions when you use the CC_ApplyXJBKerf function.
            Select Case oXJBSettings.Profile
                Case "4255"
                    If oXJBSettings.FaceWidth <= 1 Then
                        oXJBSettings.Profile = "4276"
                    End If
                Case "4552"
                    If oXJBSettings.FaceWidth <= 1 Then
                        oXJBSettings.Profile = "4553"
                    End If
                Case "4264"
                    If oXJBSettings.FaceWidth <= 1 Then
                        oXJBSettings.Profile = "4299"
                    End If
                Case "4484"
                    If oXJBSettings.FaceWidth <= 1 Then
                        oXJBSettings.Profile = "4483"
                    End If
                Case "4547"
                    If oXJBSettings.FaceWidth <= 1.375 Then
                        oXJBSettings.Profile = "4550"
                    End If
            End Select
        End If
    End Sub

    ''' <summary>
    ''' Profile is reset and stays empty when the code or thickness has no table entry.
    ''' ExteriorDepthOffset is added to rather than reset. sSteppedWidth stays zero in this routine,
    ''' so FaceWidth always equals sAdapterSize.
    ''' </summary>
    Private Sub WoodAddExtensionJambParts_GetAdapterInfo(ByVal strCode As String, ByVal sAdapterSize As Single, ByVal sAdapterThickness As Single, ByRef oAdapterSettings As clsExtensionJambAndAdapterSettings)
        oAdapterSettings.Profile = ""
        oAdapterSettings.FaceWidth = sAdapterSize
        oAdapterSettings.GroupName = strCode

        Dim sSteppedWidth As Single
        Dim sSteppedExteriorOffset As Single = 0
        Dim sSteppedThickness As Single = 0

        sSteppedWidth = 0

        'Add adapter thicknesses

        Select Case strCode
            ' Both stepped codes add 0.296875 to the part width and to the exterior offset.
            ' Example: size 1.5 gives FaceWidth 1.5 and PartWidth 1.796875.
            Case "CS-Stepped", "CS-Stepped-S4S"
                sSteppedThickness = 0.296875
                sSteppedExteriorOffset += sSteppedThickness
            Case "VL-NoLegs-Drywall"
                sSteppedExteriorOffset -= 0.03125
        End Select

        'Adjust Exterior Depth Offset
        oAdapterSettings.ExteriorDepthOffset += sSteppedExteriorOffset

        'Adjust Width per Thickness; Adjust PartWidth
        'If the adapter is not being added to the XJB, then this width will be updated in the AddExensionJamb/AddAdapter Subroutines or 
        'updated to width in the AddExtensionJamb Sub as necessary
        oAdapterSettings.FaceWidth += sSteppedWidth
        oAdapterSettings.PartWidth = oAdapterSettings.FaceWidth + sSteppedThickness

        ' For each code, the thickness picks a pair of profiles, and a FaceWidth below 1.8125
        ' picks the first of the pair, otherwise the second. Thickness must equal one of the
        ' Single literals exactly, or no profile is set. Example: CS with thickness 1.125 and
        ' FaceWidth 1.5 gives 4849, while FaceWidth 1.8125 gives 4850.
        Select Case strCode
            Case "CS"
                Select Case sAdapterThickness
                    Case 1.0625F
                        If oAdapterSettings.FaceWidth < 1.8125 Then
                            oAdapterSettings.Profile = "4847"
                        Else : oAdapterSettings.Profile = "4848"
                        End If

                    Case 1.125F
                        If oAdapterSettings.FaceWidth < 1.8125 Then
                            oAdapterSettings.Profile = "4849"
                        Else : oAdapterSettings.Profile = "4850"
                        End If

                    Case 1.4375F
                        If oAdapterSettings.FaceWidth < 1.8125 Then
                            oAdapterSettings.Profile = "4851"
                        Else : oAdapterSettings.Profile = "4852"
                        End If

                    Case 1.625F
                        If oAdapterSettings.FaceWidth < 1.8125 Then
                            oAdapterSettings.Profile = "4853"
                        Else : oAdapterSettings.Profile = "4854"
                        End If
                End Select

            ' Modern shares this table, and it is the only table here with an entry for thickness
            ' 1.
            Case "CS-S4S", "Modern"
                Select Case sAdapterThickness
                    Case 1
                        If oAdapterSettings.FaceWidth < 1.8125 Then
                            oAdapterSettings.Profile = "4480"
                        Else : oAdapterSettings.Profile = "4481"
                        End If

                    Case 1.0625F
                        If oAdapterSettings.FaceWidth < 1.8125 Then
                            oAdapterSettings.Profile = "4432"
                        Else : oAdapterSettings.Profile = "4436"
                        End If

                    Case 1.125F
                        If oAdapterSettings.FaceWidth < 1.8125 Then
                            oAdapterSettings.Profile = "4433"
                        Else : oAdapterSettings.Profile = "4437"
                        End If

                    Case 1.4375F
                        If oAdapterSettings.FaceWidth < 1.8125 Then
                            oAdapterSettings.Profile = "4434"
                        Else : oAdapterSettings.Profile = "4438"
                        End If

                    Case 1.625F
                        If oAdapterSettings.FaceWidth < 1.8125 Then
                            oAdapterSettings.Profile = "4435"
                        Else : oAdapterSettings.Profile = "4439"
                        End If
                End Select

            Case "CS-Stepped"
                Select Case sAdapterThickness
                    Case 1.0625F
                        If oAdapterSettings.FaceWidth < 1.8125 Then
                            oAdapterSettings.Profile = "4291"
                        Else : oAdapterSettings.Profile = "4295"
                        End If

                    Case 1.125F
                        If oAdapterSettings.FaceWidth < 1.8125 Then
                            oAdapterSettings.Profile = "4292"
                        Else : oAdapterSettings.Profile = "4296"
                        End If

                    Case 1.4375F
                        If oAdapterSettings.FaceWidth < 1.8125 Then
                            oAdapterSettings.Profile = "4293"
                        Else : oAdapterSettings.Profile = "4297"
                        End If

                    Case 1.625F
                        If oAdapterSettings.FaceWidth < 1.8125 Then
                            oAdapterSettings.Profile = "4294"
                        Else : oAdapterSettings.Profile = "4298"
                        End If
                End Select

            Case "CS-Stepped-S4S"
                Select Case sAdapterThickness
                    Case 1.0625F
                        If oAdapterSettings.FaceWidth < 1.8125 Then
                            oAdapterSettings.Profile = "4283"
                        Else : oAdapterSettings.Profile = "4287"
                        End If

                    Case 1.125F
                        If oAdapterSettings.FaceWidth < 1.8125 Then
                            oAdapterSettings.Profile = "4284"
                        Else : oAdapterSettings.Profile = "4288"
                        End If

                    Case 1.4375F
                        If oAdapterSettings.FaceWidth < 1.8125 Then
                            oAdapterSettings.Profile = "4285"
                        Else : oAdapterSettings.Profile = "4289"
                        End If

                    Case 1.625F
                        If oAdapterSettings.FaceWidth < 1.8125 Then
                            oAdapterSettings.Profile = "4286"
                        Else : oAdapterSettings.Profile = "4290"
                        End If
                End Select

            ' This code has one entry, at thickness 0.875, with no width test.
            Case "VL-Comp"
                Select Case sAdapterThickness
                    Case 0.875F : oAdapterSettings.Profile = "2890"
                End Select

            ' This code gets one profile regardless of thickness or width. Its offset was already
            ' moved back by 0.03125 above.
            Case "VL-NoLegs-Drywall"
                oAdapterSettings.Profile = "3022"
        End Select
    End Sub

    ''' <summary>
    ''' Handles bend-back windowsets. The profile comes back in oAdapterSettings, the lookup code in
    ''' strAdapterLookup and the size in sAdapterSize, all by reference and all reset first.
    ''' AddToFrame is always left False. The interior projection is obtained through
    ''' RunPKLibraryClassFunction, with the class and function named as strings, and then converted
    ''' with CSng.
    ''' </summary>
    Private Sub WoodAddExtensionJambParts_GetAdapterInfo_BB(ByVal oW As AWindow, ByVal sJambDepth As Single, ByVal sJambThickness As Single, ByRef strAdapterLookup As String, ByRef sAdapterSize As Single, ByRef oAdapterSettings As clsExtensionJambAndAdapterSettings)
        Dim sIAngleDeflection As Single
        Dim sAngle As Single
        Dim sEdgeAngle As Single
        Dim sBBKerfToTailAdjustment As Single
        Dim sBBStandardInteriorOffset As Single
        Dim sInteriorOffsetForBBKerf As Single
        Dim sTotalInteriorReduction As Single
        Dim sAdapterThickness As Single
        Dim sInteriorOffsetForAdapter As Single
        Dim sBBAdjustment As Single

        Dim sSmallerK1KerfDim As Single
        Dim sSmallerK1KerfProfileNumber As String

        Dim sBiggerK1KerfDim As Single
        Dim sBiggerK1KerfProfileNumber As String

        Dim sSmallerK2KerfDim As Single
        Dim sSmallerK2KerfProfileNumber As String

        Dim sBiggerK2KerfDim As Single
        Dim sBiggerK2KerfProfileNumber As String
        Dim sWindowsetAdjustment As Single
        Dim bUseSmallerK1Kerfs As Boolean

        oAdapterSettings.Profile = ""
        strAdapterLookup = ""
        oAdapterSettings.AddToFrame = False
        oAdapterSettings.FaceWidth = 0
        oAdapterSettings.PartWidth = 0
        sAdapterSize = 0

        Dim strSeries As String = oW.SeriesName

        ' sAngle decides between the square branch and the bend-back branch, and sEdgeAngle
        ' selects the kerf table.
        sAngle = BB_GetAngleofDeflection(oW.ParentWindowset, False)
        sEdgeAngle = BB_GetEdgeAngle(oW.ParentWindowset, False)
        sIAngleDeflection = CSng(LibraryObject.RunPKLibraryClassFunction(215, "WindowDimensionLogic", "BB_ReturnInteriorProjectionOffset", {oW.ParentWindowset}))

        sAdapterThickness = 0
        sWindowsetAdjustment = 0
        sInteriorOffsetForAdapter = 0
        sTotalInteriorReduction = 0
        sBBKerfToTailAdjustment = 0

        ' An angle of exactly 90 uses the jamb thickness as the adapter thickness and picks the
        ' profile from interior-offset bands, with 9999 set beyond the last band. Example: depth
        ' 4.5, projection 0.25 and thickness 0.75 give 5.5, which falls in the first band. The
        ' offset is not trimmed here, so sAdapterSize comes out equal to the depth.
        If sAngle = 90 Then
            strAdapterLookup = "CS-S4S"
            sAdapterThickness = sJambThickness
            sInteriorOffsetForAdapter = sJambDepth + sIAngleDeflection + sAdapterThickness
            'Modern is equivalent to CS-S4S
            Select Case sInteriorOffsetForAdapter
                Case Is <= 8.375F
                    oAdapterSettings.Profile = "4091"
                Case Is <= 9
                    oAdapterSettings.Profile = "4092"
                Case Is <= 10.5625F
                    oAdapterSettings.Profile = "4093"
                Case Else
                    oAdapterSettings.Profile = "9999"
            End Select
        Else
            'We need an Adapter
            sBBStandardInteriorOffset = 0.1875
            sInteriorOffsetForBBKerf = 0.125
            sSmallerK1KerfDim = 0
            sBiggerK1KerfDim = 0
            sSmallerK2KerfDim = 0
            sBiggerK2KerfDim = 0
            sSmallerK1KerfProfileNumber = ""
            sBiggerK1KerfProfileNumber = ""
            sSmallerK2KerfProfileNumber = ""
            sBiggerK2KerfProfileNumber = ""

            ' Windowsets of base type pdtInCharge use the CS-S4S lookup, unless an exact or capped
            ' match below switches it to DH-R.
            If oW.ParentWindowset.BaseProductType = ProductTypes.pdtInCharge Then
                'Use InCharge
                strAdapterLookup = "CS-S4S"

                Select Case sEdgeAngle
                    Case 10, 15
                        sSmallerK1KerfProfileNumber = "4020"
                        sSmallerK1KerfDim = 3.031
                        sBiggerK1KerfProfileNumber = "4022"
                        sBiggerK1KerfDim = 4.593
                        sWindowsetAdjustment = 0.493
                    Case 20, 25
                        sSmallerK1KerfProfileNumber = "4024"
                        sSmallerK1KerfDim = 3.593
                        sBiggerK1KerfProfileNumber = "4026"
                        sBiggerK1KerfDim = 5.187
                        sWindowsetAdjustment = 0.47
                    Case 30
                        sSmallerK1KerfProfileNumber = "4028"
                        sSmallerK1KerfDim = 3.906
                        sBiggerK1KerfProfileNumber = "4030"
                        sBiggerK1KerfDim = 5.468
                        sWindowsetAdjustment = 0.433
                    Case 45
                        sSmallerK1KerfProfileNumber = "4032"
                        sSmallerK1KerfDim = 4.937
                        sBiggerK1KerfProfileNumber = "4034"
                        sBiggerK1KerfDim = 6.437
                        sWindowsetAdjustment = 0.354
                    Case Else
                        'Do Nothing - this will change when new bend back angles are developed
                End Select

                ' Sin of the edge angle times the jamb thickness (the division by Sin 90 is 1),
                ' less 0.5 times Sin of 90 minus the edge angle, with the angles treated as
                ' degrees. Example: edge 45 and thickness 0.75 give 0.530 - 0.354, about 0.177.
                sAdapterThickness = Sin(ConvertDegreesToRadians(sEdgeAngle)) * sJambThickness / Sin(ConvertDegreesToRadians(90))

                'Get BB Kerf Adjustment to Tail
                'Don't need to adjust kerf - will give a dimension larger than CutLength with handles at 90.
                'So therefore the adapater thickness is less
                sAdapterThickness -= Sin(ConvertDegreesToRadians(90 - sEdgeAngle)) * 0.5 / Sin(ConvertDegreesToRadians(90))

                sInteriorOffsetForAdapter = sJambDepth + sIAngleDeflection + sAdapterThickness

                'Establish if we are a 15 and 25 degree InCharge product, which needs some special logic
                'so we can trigger the addition of K-1 and K-2 Clips
                bUseSmallerK1Kerfs = False
                Select Case sEdgeAngle
                    Case 15, 25
                        bUseSmallerK1Kerfs = True
                        sSmallerK1KerfDim = Sin(ConvertDegreesToRadians(85)) * sSmallerK1KerfDim / Sin(ConvertDegreesToRadians(90))
                        sBiggerK1KerfDim = Sin(ConvertDegreesToRadians(85)) * sBiggerK1KerfDim / Sin(ConvertDegreesToRadians(90))
                End Select

                'Smaller one (with the K lips)
                If sInteriorOffsetForAdapter < (sSmallerK1KerfDim - sBBStandardInteriorOffset) Then
                    oAdapterSettings.Profile = sSmallerK1KerfProfileNumber

                ElseIf sInteriorOffsetForAdapter < sSmallerK1KerfDim And Not SinglesAreEqual(sInteriorOffsetForAdapter, sSmallerK1KerfDim) Then
                    oAdapterSettings.Profile = sSmallerK1KerfProfileNumber
                    sInteriorOffsetForAdapter -= sBBStandardInteriorOffset

                ElseIf SinglesAreEqual(sInteriorOffsetForAdapter, sSmallerK1KerfDim) Then
                    oAdapterSettings.Profile = sSmallerK1KerfProfileNumber
                    If bUseSmallerK1Kerfs = False Then strAdapterLookup = "DH-R"

                    'Bigger one
                ElseIf sInteriorOffsetForAdapter < (sBiggerK1KerfDim - sBBStandardInteriorOffset) Then
                    oAdapterSettings.Profile = sBiggerK1KerfProfileNumber

                ElseIf sInteriorOffsetForAdapter < sBiggerK1KerfDim And Not SinglesAreEqual(sInteriorOffsetForAdapter, sBiggerK1KerfDim) Then
                    oAdapterSettings.Profile = sBiggerK1KerfProfileNumber
                    sInteriorOffsetForAdapter -= sBBStandardInteriorOffset

                ElseIf SinglesAreEqual(sInteriorOffsetForAdapter, sBiggerK1KerfDim) Then
                    oAdapterSettings.Profile = sBiggerK1KerfProfileNumber
                    If bUseSmallerK1Kerfs = False Then strAdapterLookup = "DH-R"

                ElseIf sInteriorOffsetForAdapter < (sBiggerK1KerfDim + sBBStandardInteriorOffset) AndAlso sInteriorOffsetForAdapter - sBiggerK1KerfDim < (sBBStandardInteriorOffset - sInteriorOffsetForBBKerf) Then
                    oAdapterSettings.Profile = sBiggerK1KerfProfileNumber
                    sInteriorOffsetForAdapter -= sBBStandardInteriorOffset

                ElseIf sInteriorOffsetForAdapter < (sBiggerK1KerfDim + sBBStandardInteriorOffset) Then
                    oAdapterSettings.Profile = sBiggerK1KerfProfileNumber
                    sInteriorOffsetForAdapter -= (sBBStandardInteriorOffset + sInteriorOffsetForBBKerf)

                ElseIf bUseSmallerK1Kerfs Then
                    oAdapterSettings.Profile = sBiggerK1KerfProfileNumber
                    sInteriorOffsetForAdapter -= sBBStandardInteriorOffset

                Else
                    oAdapterSettings.Profile = sBiggerK1KerfProfileNumber
                    sInteriorOffsetForAdapter = sBiggerK1KerfDim
                    If bUseSmallerK1Kerfs = False Then strAdapterLookup = "DH-R"
                End If

                ' Dividing by Sin 85 undoes the earlier scaling, and the increase is kept in
                ' sTotalInteriorReduction. The size formula adds it back, so sAdapterSize uses the
                ' unscaled offset while FaceWidth gets the rescaled one.
                Select Case sEdgeAngle
                    Case 15, 25
                        sBBAdjustment = sInteriorOffsetForAdapter
                        sInteriorOffsetForAdapter = Sin(ConvertDegreesToRadians(90)) * sInteriorOffsetForAdapter / Sin(ConvertDegreesToRadians(85))
                        sTotalInteriorReduction = sInteriorOffsetForAdapter - sBBAdjustment
                End Select
            Else
                'Use Dual Heater Perimeter Insulator
                strAdapterLookup = "DH"

                Select Case sEdgeAngle
                    Case 30
                        sSmallerK1KerfProfileNumber = "4326"
                        sSmallerK1KerfDim = 1.628
                        sBiggerK1KerfProfileNumber = "4328"
                        sBiggerK1KerfDim = 2.253
                        sSmallerK2KerfProfileNumber = "4331"
                        sSmallerK2KerfDim = 3.629
                        sBiggerK2KerfProfileNumber = "4330"
                        sBiggerK2KerfDim = 3.815
                        sAdapterThickness = 0.266
                        sWindowsetAdjustment = 0.449

                    Case 45
                        sSmallerK1KerfProfileNumber = "4332"
                        sSmallerK1KerfDim = 2.84
                        sBiggerK1KerfProfileNumber = "4334"
                        sBiggerK1KerfDim = 3.465
                        sSmallerK2KerfProfileNumber = "4333"
                        sSmallerK2KerfDim = 4.841
                        sBiggerK2KerfProfileNumber = "4336"
                        sBiggerK2KerfDim = 5.022
                        sAdapterThickness = 0.442
                        sWindowsetAdjustment = 0.088

                    Case Else
                        'Do Nothing - this will change when new bend back angles are developed
                End Select

                sInteriorOffsetForAdapter = sJambDepth + sIAngleDeflection + sAdapterThickness

                ' Here the first three dimensions are matched at or below with the offset left
                ' unchanged. Only the bigger second dimension gets the trim, exact-match and
                ' overflow handling, and DH-R is set with no 15/25 exception. Example: edge 45 and
                ' offset 4.9 give 4336 with offset 4.7125.
                If sInteriorOffsetForAdapter < sSmallerK1KerfDim Or SinglesAreEqual(sInteriorOffsetForAdapter, sSmallerK1KerfDim) Then
                    oAdapterSettings.Profile = sSmallerK1KerfProfileNumber

                ElseIf sInteriorOffsetForAdapter < sBiggerK1KerfDim Or SinglesAreEqual(sInteriorOffsetForAdapter, sBiggerK1KerfDim) Then
                    oAdapterSettings.Profile = sBiggerK1KerfProfileNumber

                ElseIf sInteriorOffsetForAdapter < sSmallerK2KerfDim Or SinglesAreEqual(sInteriorOffsetForAdapter, sSmallerK2KerfDim) Then
                    oAdapterSettings.Profile = sSmallerK2KerfProfileNumber

                ElseIf sInteriorOffsetForAdapter < (sBiggerK2KerfDim - sBBStandardInteriorOffset) Then
                    oAdapterSettings.Profile = sBiggerK2KerfProfileNumber

                ElseIf sInteriorOffsetForAdapter < sBiggerK2KerfDim And Not SinglesAreEqual(sInteriorOffsetForAdapter, sBiggerK2KerfDim) Then
                    oAdapterSettings.Profile = sBiggerK2KerfProfileNumber
                    sInteriorOffsetForAdapter -= sBBStandardInteriorOffset

                ElseIf SinglesAreEqual(sInteriorOffsetForAdapter, sBiggerK2KerfDim) Then
                    oAdapterSettings.Profile = sBiggerK2KerfProfileNumber
                    strAdapterLookup = "DH-R"

                ElseIf sInteriorOffsetForAdapter < (sBiggerK2KerfDim + sBBStandardInteriorOffset) AndAlso sInteriorOffsetForAdapter - sBiggerK2KerfDim < (sBBStandardInteriorOffset - sInteriorOffsetForBBKerf) Then
                    oAdapterSettings.Profile = sBiggerK2KerfProfileNumber
                    sInteriorOffsetForAdapter -= sBBStandardInteriorOffset

                ElseIf sInteriorOffsetForAdapter < (sBiggerK2KerfDim + sBBStandardInteriorOffset) Then
                    oAdapterSettings.Profile = sBiggerK2KerfProfileNumber
                    sInteriorOffsetForAdapter -= (sBBStandardInteriorOffset + sInteriorOffsetForBBKerf)

                Else
                    oAdapterSettings.Profile = sBiggerK2KerfProfileNumber
                    sInteriorOffsetForAdapter = sBiggerK2KerfDim
                    strAdapterLookup = "DH-R"
                End If
            End If
        End If

        ' FaceWidth is the offset after any trim or cap. PartWidth adds the per-angle adjustment,
        ' which is zero in the square branch and for unlisted angles.
        oAdapterSettings.FaceWidth = sInteriorOffsetForAdapter
        oAdapterSettings.PartWidth = oAdapterSettings.FaceWidth + sWindowsetAdjustment

        ' The size is the jamb depth less the amount the offset was trimmed, rounded to a 0.015625
        ' step. Example: depth 4.5 with a 0.1875 trim gives 4.3125.
        sAdapterSize = sJambDepth - MathHelpers.Round(sJambDepth + sIAngleDeflection + sAdapterThickness - sInteriorOffsetForAdapter + sTotalInteriorReduction, 0.015625, GeneralMath.RoundDirection.Nearest)
    End Sub

    ''' <summary>
    ''' Returns the windows sharing one jamb run with oW, in oSMG.WIDs order. The list is empty when
    ''' oW or oSMG is Nothing or when WIDs is empty.
    ''' </summary>
    Public Function WoodAddExtensionJambParts_CreateXJBWindowList(ByVal oW As AWindow, ByVal oSMG As MullHelpers.SubMullGroup, ByVal oListOfWindowsToCheck As WindowList, ByVal dInteriorMullCasingInfo As Dictionary(Of Mull, MilenixInteriorMullCasingInfo)) As WindowList
        Dim iWindowCount As Integer
        Dim bWindowAdded As Boolean
        Dim oWAdd As AWindow
        Dim iWindowListCount As Integer
        Dim oAllWindowsToCompare As New WindowList
        Dim oJambXJBList As New WindowList

        If oW Is Nothing = False AndAlso oSMG Is Nothing = False AndAlso oSMG.WIDs.Count > 0 Then
            oAllWindowsToCompare.Add(oW)

            ' An individually boxed unit keeps only itself as a candidate.
            If WoodAddExtensionJambParts_IsUnitBoxedIndividually(oW) = False Then
                ' The loop variable is not used inside. Repeating the pass Count times lets a
                ' window that qualifies only after others have been collected still be picked up
                ' on a later pass.
                For iWindowCount = 0 To oListOfWindowsToCheck.Count - 1
                    For Each oWAdd In oListOfWindowsToCheck
                        bWindowAdded = False

                        ' Is compares references, so a window already collected is never added
                        ' twice.
                        For iWindowListCount = 0 To oAllWindowsToCompare.Count - 1
                            If oWAdd Is oAllWindowsToCompare.Item(iWindowListCount) Then
                                bWindowAdded = True
                                Exit For
                            End If
                        Next

                        If bWindowAdded = False Then
                            ' The test receives the windows collected so far along with the
                            ' candidate.
                            If WoodAddExtensionJambParts_ShouldWindowBePartOfXJBList(oSMG, oAllWindowsToCompare, oWAdd, dInteriorMullCasingInfo) Then
                                oAllWindowsToCompare.Add(oWAdd)
                            End If
                        End If
                    Next
                Next
            End If

            'IMPORTANT: Order the Jambs IAW with oSMG
            Dim oWSource As AWindow
            Dim oWTarget As AWindow

            ' Keeps collected windows in WIDs order and drops any that are not in WIDs. A window
            ' listed twice in WIDs would appear twice in the result.
            For Each oWSource In oSMG.WIDs
                For Each oWTarget In oAllWindowsToCompare
                    If oWSource Is oWTarget Then
                        oJambXJBList.Add(oWTarget)
                    End If
                Next
            Next
        End If

        Return oJambXJBList
    End Function

    ''' <summary>
    ''' Returns True for frame-allocated jambs, or, outside the first named series, for a
    ''' wrapping-wide jamb-individually answer, a folding door or window, a multi-slide, a pocket
    ''' window, a hung unit with a retractable screen, or a recessed-head answer of Yes.
    ''' </summary>
    Private Function WoodAddExtensionJambParts_IsUnitBoxedIndividually(ByVal oW As Window) As Boolean
        Dim bIsUnitBoxedIndividually As Boolean = False

        If WoodAddExtensionJambParts_IsUnitWithFrameAllocatedJambs(oW) Then
            bIsUnitBoxedIndividually = True
        Else
            Dim bExteriorDoor As Boolean = CC_IsFoldingDoorOrWindow(oW)
            Dim bMultiSlide As Boolean = CC_IsMultiSlide(oW)
            Dim bSwingingDoorTransom As Boolean = CC_IsSwingingDoorTransom(oW)
            Dim bDoubleSingleHungTransom As Boolean = CC_IsDoubleSingleHungTransom(oW)
            Dim bPocketWindow As Boolean = CC_IsPocketWindow(oW)
            Dim bDoubleHung As Boolean = CC_IsDoubleHung(oW)
            Dim bSingleHung As Boolean = CC_IsSingleHung(oW)
            Dim strFrameType As String = GetQuestionCurrentBackEndValue(oW, "Unit", "Frame Type", True, "")
            Dim strOperation As String = GetQuestionCurrentBackEndValue(oW, "Unit", "Operation", True, "")
            Dim strProfile As String = GetQuestionCurrentBackEndValue(oW, "Unit", "Clad Profile", True, "")
            Dim strModel As String = GetQuestionCurrentBackEndValue(oW, "Unit", "Model", True, "")
            Dim strScreenType As String = GetQuestionCurrentBackEndValue(oW, "Hardware-Accessories", "Screen", True, "")
            Dim strRetractionType As String = GetQuestionCurrentBackEndValue(oW, "Hardware-Accessories", "Retractable Screen with Recessed Head Location", True, "")
            ' This answer is read from the parent wrapping rather than the unit, and any value
            ' starting with Yes counts.
            Dim strJambAllUnitsInd As String = GetQuestionCurrentBackEndValue(oW.ParentWrapping, "Casing-Jambs-Trim", "Jamb All Units Individually to Full Jamb Depth", True, "")
            Dim strProfilePrefix As String = WoodAddExtensionJambParts_GetUnitProfileWithPrefix(oW)

            'Updated condition to handle Vivante Render in Paradigm separate from appearing in Price Pak only
            If oW.SeriesName = "Vivante Windows and Doors" Then
            ElseIf strJambAllUnitsInd.StartsWith("Yes") Then
                bIsUnitBoxedIndividually = True
            ElseIf bExteriorDoor OrElse bMultiSlide Then
                bIsUnitBoxedIndividually = True
            ElseIf bPocketWindow Then
                bIsUnitBoxedIndividually = True
            ElseIf (bDoubleHung Or bSingleHung) And strScreenType.StartsWith("Retractable Screen") Then
                bIsUnitBoxedIndividually = True
            ElseIf strRetractionType = "Yes" Then
                bIsUnitBoxedIndividually = True
            End If
        End If

        Return bIsUnitBoxedIndividually
    End Function

    ''' <summary>
    ''' Exterior doors are detected here with CC_IsExteriorDoor, unlike the folding-door check in
    ''' the caller.
    ''' </summary>
    Private Function WoodAddExtensionJambParts_IsUnitWithFrameAllocatedJambs(ByVal oW As Window) As Boolean
        Dim bIsUnitWithFrameAllocatedJambs As Boolean = False
        Dim bExteriorDoor As Boolean = CC_IsExteriorDoor(oW)
        Dim bSwingingDoorTransom As Boolean = CC_IsSwingingDoorTransom(oW)
        Dim strFrameType As String = GetQuestionCurrentBackEndValue(oW, "Unit", "Frame Type", True, "")
        Dim strOperation As String = GetQuestionCurrentBackEndValue(oW, "Unit", "Operation", True, "")
        Dim strSidelightOperation As String = GetQuestionCurrentBackEndValue(oW, "Unit", "Sidelite Operation", True, "")
        Dim strSashMaterial As String = GetQuestionCurrentBackEndValue(oW, "Unit", "Sash Material", True, "")
        Dim strModel As String = GetQuestionCurrentBackEndValue(oW, "Unit", "Model", True, "")
        Dim strScreenType As String = GetQuestionCurrentBackEndValue(oW, "Hardware-Accessories", "Screen", True, "")
        Dim bPocketWindow As Boolean = CC_IsPocketWindow(oW)

        'NOT A BOXED UNIT (individually):...
        '   AN EXTERIOR DOOR: 
        '           * Operation = Inswing, or Exterior Door Material = Steel
        '   A SWINGING DOOR TRANSOM:
        '           * Operation = Inswing AND Model = Match Inswing Door Profile

        'Updated condition to handle Vivante Render in Paradigm separate from appearing in Price Pak only
        If oW.SeriesName = "Vivante Windows and Doors" Then
        ElseIf oW.SeriesName = "VistaLuxe Collection" Then
            ' Only inswing units qualify in this series: an exterior door whose sidelight
            ' operation is not fixed direct set, or a swinging door transom whose frame type is
            ' not Direct Set.
            If strOperation = "Inswing" And ((bExteriorDoor And strSidelightOperation <> "Fixed - Direct Set") _
                    Or (bSwingingDoorTransom And strFrameType <> "Direct Set")) Then
                bIsUnitWithFrameAllocatedJambs = True
            End If
        ElseIf (bExteriorDoor And (strOperation = "Inswing" Or strSashMaterial.Contains("Steel"))) _
                OrElse (bSwingingDoorTransom And (strOperation = "Inswing" And strModel = "Match Inswing Door Profile")) Then
            ' In other series, an exterior door qualifies when it is inswing or its sash material
            ' contains Steel. A swinging door transom qualifies only when it is inswing and its
            ' model matches the inswing door profile.
            bIsUnitWithFrameAllocatedJambs = True
        End If

        Return bIsUnitWithFrameAllocatedJambs
    End Function

End Class
