Imports WeltaRia.VSACommon
Imports TormeVex
Imports WeltaRia

Partial Public Class BillOfMaterials_Routings_AssemblyInstructions
    Inherits WeltaRia.VSAPKLibrary

#Region "Labor and Minutes/Unit Instruction Overrides"

    ''' -------------------------------------------------------------------
    ''' <summary>
    ''' Add "Labor to Sub-Assembly" Instruction to the supplied assembly.
    ''' Labor to Sub-Assembly corresponds to the field "Minutes Per Unit"
    ''' on a Routing Code (that is, the amount of time to be spent to assemble
    ''' that level) in ProManage kiosk.
    ''' </summary>
    ''' <param name="Common">Parent Common object containing assembly.</param>
    ''' <param name="oAssembly">Assembly object to which Labor will be appended.</param>
    ''' <remarks>
    ''' The Labor resource time requirement MUST follow instruction 10.01 and
    ''' be of the format 0.00_Labor
    ''' (i.e. Number Underscore Labor, two decimal places allowed)
    ''' for time (or Labor) Co-relation to occur.  It MUST be the first line item.
    ''' </remarks>
    ''' -------------------------------------------------------------------
    Private Function AddLaborSubAssemblyInstructions(ByVal Common As VSACommon, _
                                                     ByVal oAssembly As MultilevelBom) As Single

        ' Every flag and answer comes from Common.Windows(0) alone, so Windows must hold at least
        ' one entry. Other windows in Common do not change the result.
        Dim blnAwning As Boolean = CC_IsAwning(Common.Windows(0))
        Dim blnBasementWindow As Boolean
        Dim blnCasementAwningPicture As Boolean = CC_IsCasementAwningPicture(Common.Windows(0))
        Dim blnCasementAwningTransom As Boolean = CC_IsCasementAwningTransom(Common.Windows(0))
        Dim blnDoubleHungS1Studio As Boolean
        Dim blnDoubleHungS2Studio As Boolean = CC_IsDoubleHungStudio(Common.Windows(0))
        Dim blnDoubleHungTransom As Boolean = CC_IsDoubleHungTransom(Common.Windows(0))
        Dim blnGeometric As Boolean
        Dim blnKVWPocket As Boolean
        Dim blnPictureSlider As Boolean
        Dim blnPocketWindow As Boolean
        Dim blnRadiusHead As Boolean
        Dim blnRectangle As Boolean
        Dim blnSingleHung As Boolean = CC_IsSingleHung(Common.Windows(0))
        Dim blnSingleHungStudio As Boolean = CC_IsSingleHungStudio(Common.Windows(0))
        Dim blnSingleHungTransom As Boolean = CC_IsSingleHungTransom(Common.Windows(0))
        Dim blnSingleSlider As Boolean = CC_IsSingleSlider(Common.Windows(0))
        Dim blnDoubleSlider As Boolean = CC_IsDoubleSlider(Common.Windows(0))
        Dim blnTripleSlider As Boolean = CC_IsTripleSlider(Common.Windows(0))
        Dim blnSlidingDoor As Boolean
        Dim blnSlidingDoorTransom As Boolean

        blnPictureSlider = CC_IsPictureSlider(Common.Windows(0))
        blnRectangle = CC_IsRectangle(Common.Windows(0))
        blnPocketWindow = CC_IsPocketWindow(Common.Windows(0))
        blnSlidingDoor = CC_IsSlidingDoor(Common.Windows(0))
        blnSlidingDoorTransom = CC_IsSlidingDoorTransom(Common.Windows(0))
        blnBasementWindow = CC_IsBasement(Common.Windows(0))
        blnKVWPocket = CC_KVWPocketReplacement(Common.Windows(0))
        blnRadiusHead = CC_IsRadiusHead(Common.Windows(0))
        blnGeometric = CC_IsGeometric(Common.Windows(0))

        ' Holds fractional minutes such as 0.266 in the same Single type the function returns.
        Dim intMinutesPerUnitToAdd As Single
        Dim strAccessoriesForSashLimiter As String
        Dim strAddLabor As String
        Dim strBalanceCover As String
        Dim strExtCasingAccessories As String
        Dim strFinishAndAccessories As String
        Dim strIsBasementWindow As String
        Dim strNiteLatchFallProtection As String
        Dim strPassThruOption As String
        Dim strProductSeries As String
        Dim strProductType As String
        Dim strTopSashHandle As String

        '' ** Check each window for each answer given by user and then
        '' assign the pertinent time something must take to perform the action in minutes.

        '' SHARED FIELDS Among Products

        strAccessoriesForSashLimiter = GetQuestionCurrentBackEndValue(Common.Windows(0), _
                                                                      "Hardware-Accessories", _
                                                                      "Sash Limiter", _
                                                                      True)
        strNiteLatchFallProtection = GetQuestionCurrentBackEndValue(Common.Windows(0), _
                                                                    "Hardware-Accessories", _
                                                                    "Nite Latch/Fall Protection", _
                                                                    True)
        strTopSashHandle = GetQuestionCurrentBackEndValue(Common.Windows(0), _
                                                          "Hardware-Accessories", _
                                                          "Top Sash Handle", _
                                                          True)
        strPassThruOption = GetQuestionCurrentBackEndValue(Common.Windows(0), _
                                                            "Hardware-Accessories", _
                                                            "Pass Thru Option", _
                                                            True)
        strBalanceCover = GetQuestionCurrentBackEndValue(Common.Windows(0), _
                                                         "Species-Finish-Color", _
                                                         "Balance Cover", _
                                                         True)
        blnDoubleHungS1Studio = False
        strFinishAndAccessories = GetQuestionCurrentBackEndValue(Common.Windows(0), _
                                                                 "Species-Finish-Color", _
                                                                 "Interior Finish", _
                                                                 True)
        ' The casing and installation-prep questions are read from the window's ParentWrapping,
        ' not from the window itself.
        strExtCasingAccessories = GetQuestionCurrentBackEndValue(Common.Windows(0).ParentWrapping, _
                                                                 "Casing-Jambs-Trim", _
                                                                 "Exterior Casing/Accessories", _
                                                                 True)
        strAddLabor = GetQuestionCurrentBackEndValue(Common.Windows(0).ParentWrapping, _
                                                     "Casing-Jambs-Trim", _
                                                     "Prep for Installation", _
                                                     True)

        ' The series and type are compared below as exact strings such as "Latitude Series" and
        ' "DoubleHung". A value that differs in spelling matches no branch and leaves the base at
        ' 0.0.
        strProductSeries = Common.Windows(0).SeriesName.ToString
        strProductType = Common.Windows(0).ProductType.ToString
        ' The base minutes come from the If/ElseIf chain below, and the first matching branch
        ' wins, so branch order decides the value. A series other than "Latitude Series" or
        ' "Windquest Series", or a product that no branch matches, keeps 0.0 and gets only the
        ' add-ons. Any Latitude DoubleHung that is not a pocket window stops at 0.266 before the
        ' studio/transom test, so the later DoubleHung pocket branch sees only pocket units. The
        ' triple slider with KVW pocket (0.355) must stay ahead of the plain triple slider
        ' (0.3125). The Latitude basement branch comes last, so a basement rectangle gets 0.375
        ' only when no earlier Latitude branch matched.
        intMinutesPerUnitToAdd = 0.0

        '========================= LATITUDE ================================='

        If strProductSeries = "Latitude Series" And _
           blnAwning = True Then
            '' Awning 1
            intMinutesPerUnitToAdd = 0.54
        ElseIf strProductSeries = "Latitude Series" And _
           strProductType = "Casement" And _
           blnRectangle = True Then
            '' Casement - Standard - Rectangle
            intMinutesPerUnitToAdd = 0.5
        ElseIf strProductSeries = "Latitude Series" And _
           strProductType = "DoubleHung" And _
           blnPocketWindow = False Then
            '' Double Hung Rectangle
            intMinutesPerUnitToAdd = 0.266
        ElseIf strProductSeries = "Latitude Series" And _
               blnSingleHung = True And _
               blnRectangle = True Then
            ' Only rectangular single hung lands here. Non-rectangular single hung falls through
            ' to later branches that split by assembly name: "Frame" gets 3.09 and any name
            ' containing "Sash" gets 0.295. Other names go on to the radius-head and geometric
            ' tests.
            intMinutesPerUnitToAdd = 0.295
        ElseIf strProductSeries = "Latitude Series" And _
                (blnCasementAwningPicture = True Or _
                 blnCasementAwningTransom = True Or _
                 blnDoubleHungS2Studio = True Or _
                 blnDoubleHungTransom = True Or _
                 blnSingleHungStudio = True Or _
                 blnSingleHungTransom = True) And _
               blnRectangle = True Then
            '' For all S2/S3 Slider Mechanical Units as Indicated under
            '' Work Center 2 (or equals % on Shorthand).
            intMinutesPerUnitToAdd = 0.33
        ElseIf strProductSeries = "Latitude Series" And _
            blnSingleSlider = True Then
            '' For all S1/S2/S3 Slider Mechanical Units as Indicated under
            '' Work Center 2 (or equals % on Shorthand).
            intMinutesPerUnitToAdd = 0.25
        ElseIf strProductSeries = "Latitude Series" And _
                blnDoubleSlider = True And _
                blnPocketWindow = False Then
            '' For all S1/S2/S3 Slider Mechanical Units as Indicated under
            '' Work Center 2 (or equals % on Shorthand).
            intMinutesPerUnitToAdd = 0.266
        ElseIf strProductSeries = "Latitude Series" And _
                blnTripleSlider = True And _
                blnKVWPocket = True Then
            '' For all S1/S2/S3 Slider Mechanical Units as Indicated under
            '' Work Center 2 (or equals % on Shorthand).
            intMinutesPerUnitToAdd = 0.355
        ElseIf strProductSeries = "Latitude Series" And _
                blnTripleSlider = True Then
            '' For all S1/S2/S3 Slider Mechanical Units as Indicated under
            '' Work Center 2 (or equals % on Shorthand).
            intMinutesPerUnitToAdd = 0.3125
        ElseIf strProductSeries = "Latitude Series" And _
            blnPictureSlider = True Then
            '' This will cover: Slider(P) - Flat Glass Picture Slider
            intMinutesPerUnitToAdd = 0.33
        ElseIf strProductSeries = "Latitude Series" And _
               (strProductType = "DoubleHung" Or blnDoubleSlider = True) And _
               blnPocketWindow = True Then
            '' This will cover: Double Hung Single Slider W/Pocket Replacement Window
            '' S2/S3 Mech. Unit 
            intMinutesPerUnitToAdd = 0.32
        ElseIf strProductSeries = "Latitude Series" And _
                blnSingleHung = True And _
                blnRectangle = False And _
                oAssembly.Name = "Frame" Then
            '' Geometric Single Hung Gothic - Frame
            intMinutesPerUnitToAdd = 3.09
        ElseIf strProductSeries = "Latitude Series" And _
                blnSingleHung = True And _
                blnRectangle = False And _
                oAssembly.Name.Contains("Sash") Then
            '' Geometric Single Hung Gothic - Case of 1 Part of the Sash
            intMinutesPerUnitToAdd = 0.295
        ElseIf strProductSeries = "Latitude Series" And _
                blnRadiusHead = True Then
            '' This will cover: All Radius & Spring Geometrics (Flat or Radius Head)
            intMinutesPerUnitToAdd = 2.5
        ElseIf strProductSeries = "Latitude Series" And _
                blnGeometric = True Then
            '' This will cover: All Geometric - Triangle, Trapezoid or Greek Revival Windows
            intMinutesPerUnitToAdd = 1.5
        ElseIf strProductSeries = "Latitude Series" And _
                blnSlidingDoor = True And _
                strProductType = "SingleSlidingDoor" Then
            '' Latitude Sliding Door
            intMinutesPerUnitToAdd = 0.65
        ElseIf strProductSeries = "Latitude Series" And _
                blnSlidingDoor = True And _
                strProductType = "DoubleSlidingDoor" Then
            '' Latitude Sliding Door
            intMinutesPerUnitToAdd = 0.6
        ElseIf strProductSeries = "Latitude Series" And _
                blnSlidingDoor = True And _
                strProductType = "QuadSlidingDoor" Then
            '' Latitude Sliding Door
            intMinutesPerUnitToAdd = 0.9
        ElseIf strProductSeries = "Latitude Series" And _
                blnSlidingDoorTransom = True Then
            '' Latitude Sliding Door Transom
            intMinutesPerUnitToAdd = 0.83
        ElseIf strProductSeries = "Windquest Series" And _
                blnAwning = True Then
            '' Windquest Awning
            intMinutesPerUnitToAdd = 0.83
        ElseIf strProductSeries = "Windquest Series" And _
                strProductType = "Casement" Then
            '' Casement 1.5 for Windquest
            intMinutesPerUnitToAdd = 0.75
        ElseIf strProductSeries = "Windquest Series" And _
                strProductType = "DoubleHung" Then
            '' Double Hung 2 for Windquest
            intMinutesPerUnitToAdd = 0.49
        ElseIf strProductSeries = "Windquest Series" And _
                blnSingleHung = True Then
            '' Single Hung 1.125 for Windquest
            intMinutesPerUnitToAdd = 0.765
        ElseIf strProductSeries = "Windquest Series" And _
                (blnCasementAwningPicture = True Or _
                blnCasementAwningTransom = True) Then
            '' For all S2/S3 Slider Mechanical Units as Indicated under
            '' Work Center 2 (or equals % on Shorthand) 1.125 for Windquest
            intMinutesPerUnitToAdd = 0.6
        ElseIf strProductSeries = "Windquest Series" And _
                strProductType = "SingleSlider" Then
            '' All Windquest Slider Products 1.125
            intMinutesPerUnitToAdd = 0.85
        ElseIf strProductSeries = "Latitude Series" And _
            blnBasementWindow = True And _
            blnRectangle = True Then
            '' This will cover: Basement Windows Only
            intMinutesPerUnitToAdd = 0.375
        End If
        If strProductSeries = "Latitude Series" And _
                blnKVWPocket = True Then
            '' This will be added on to the previous value
            intMinutesPerUnitToAdd = intMinutesPerUnitToAdd + 0.5
        End If

        '' ASSESSS MISC. ADDITIONAL INFORMATION > '         
        '' NOTES EACH ONE LISTED GOES IN EXTRA MINUTES & PER UNIT TO THE FRAME ONLY

        If strAccessoriesForSashLimiter.Contains("Yes") And _
            oAssembly.Name = "Frame" Then
            '' Accessories for Sash Limiter
            intMinutesPerUnitToAdd = intMinutesPerUnitToAdd + 0.04
        End If
        ' The add-ons below stack on top of the base value. The sash limiter check above accepts
        ' any answer containing "Yes", but this one and the rest need exactly "Yes". Example: a
        ' Latitude double hung rectangle "Frame" with Nite Latch and Balance Cover "Yes" gives
        ' 0.266 + 0.07 + 0.05 = 0.386.
        If strNiteLatchFallProtection = "Yes" And _
            oAssembly.Name = "Frame" Then
            '' Nite  Latch / Fall Protection
            intMinutesPerUnitToAdd = intMinutesPerUnitToAdd + 0.07
        End If
        ' This is the only add-on that goes to sash assemblies (any name containing "Sash"), and
        ' it applies to Latitude only. And does not short-circuit, so Name.Contains runs for every
        ' assembly and Name must not be Nothing.
        If strProductSeries = "Latitude Series" And _
            strTopSashHandle = "Yes" And _
            oAssembly.Name.Contains("Sash") Then
            '' Top Sash Handle < With other window value
            '' added to the sash value only
            intMinutesPerUnitToAdd = intMinutesPerUnitToAdd + 0.04
        End If
        ' Pass Thru adds only on Latitude frames, so a Windquest frame answered "Yes" gets nothing
        ' here.
        If strProductSeries = "Latitude Series" And _
            strPassThruOption = "Yes" And _
            oAssembly.Name = "Frame" Then
            '' Pass Thru Option
            intMinutesPerUnitToAdd = intMinutesPerUnitToAdd + 0.08
        End If
        ' Both accepted answers add the same 0.05.
        If (strBalanceCover = "Yes" Or _
            strBalanceCover = "Balance Cover with Rail Filler") And _
            oAssembly.Name = "Frame" Then
            '' Balance Cover / Balance Cover with Rail Filler
            intMinutesPerUnitToAdd = intMinutesPerUnitToAdd + 0.05
        End If
        If blnDoubleHungS1Studio = True And _
            oAssembly.Name = "Frame" Then
            '' Double Hung S1 Studio
            intMinutesPerUnitToAdd = intMinutesPerUnitToAdd + 0.05
        End If
        ' The 0.42 is added only when the Interior Finish answer is exactly "Interior Laminate".
        If strFinishAndAccessories = "Interior Laminate" And _
            oAssembly.Name = "Frame" Then
            '' Interior Laminate
            intMinutesPerUnitToAdd = intMinutesPerUnitToAdd + 0.42
        End If
        ' Only the exact answer "Frame Expander" adds time; other casing answers add nothing.
        If strExtCasingAccessories = "Frame Expander" And _
            oAssembly.Name = "Frame" Then
            '' Exterior Casing Exp.Accessories
            intMinutesPerUnitToAdd = intMinutesPerUnitToAdd + 0.05
        End If
        If strAddLabor = "Yes" And _
            oAssembly.Name = "Frame" Then
            '' Prep for Installation
            intMinutesPerUnitToAdd = intMinutesPerUnitToAdd + 0.06
        End If

        ' A sash assembly returns its base and the KVW add plus at most the 0.04 Top Sash Handle
        ' add-on. An assembly named neither "Frame" nor containing "Sash" returns the base and the
        ' KVW add alone.
        Return intMinutesPerUnitToAdd

    End Function

#End Region

#Region "Assign Routing Assembly Instructions"

    ''' ------------------------------------------------------------------------
    ''' <summary>
    ''' This function is used to call other functions that are used to add
    ''' RoutingCodes for vinyl and wood products or add routing instructions
    ''' such as lead time or minutes per unit.
    ''' </summary>
    ''' <remarks></remarks>
    ''' ------------------------------------------------------------------------
    Sub AssignWindowRoutingCodes(ByVal Common As VSACommon)

        ' The vinyl/wood split is decided from the first window only.
        Dim blnVinyl As Boolean = CC_IsVinyl(Common.Windows(0))

        If blnVinyl = True Then

            '' APPLY A LEAD TIME TO THE ASSEMBLY
            AssignWorkCenterRoutingCodesToAssemblies_VinylProducts(Common)
            ' Vinyl gets work-center codes and lead time but no minutes-per-unit instruction call
            ' here.
            AddLeadTimeRoutingInstructions(Common)

        Else

            '' Add Wood Routing Codes and Assembly Instructions to 
            '' Each Sub-Assembly

            '' #15.01 >> Assign Work Center Routing Codes to Assemblies
            '' for Wood Products
            AssignWorkCenterRoutingCodesToAssemblies_WoodProducts(Common)
            AddLeadTimeRoutingInstructions(Common)
            ' Only wood products reach this call, after their routing codes and lead-time
            ' instructions have been added.
            AddMinutesPerUnitInstructions_Wood(Common)

        End If

    End Sub

#End Region

End Class
