' Checks every window in common.Windows against radius and geometric shape rules, and posts
' messages through AddWindowLimitation_Hard, AddWindowLimitation_Sizing_Overrideable and
' AddWindowLimitation_ManufacturerNote. The work is a fixed run of independent sections. Each
' section loops over all windows, sets shared Boolean flags, and posts its message either inside
' the loop or once after it. The flags and message strings are declared once and reused, so each
' section resets the ones it needs before its loop. The series name and unit type are read from
' the first window only and then applied to the checks of every window.
Imports ZALDETIA.Language
Imports TormeVex
Imports ZALDETIA.DrawingLibrary
Imports WeltaRia
Imports WeltaRia.Data
Imports WeltaRia.PKLibrary.CommonConstants
Partial Public Class CalcLimitations
    Inherits GeneratedScript_CalcLimitations

#Region "3: Main Methods, AfterAddUnit - CalculateLimitations_RadiusGeo "

    ''' <summary>
    ''' common supplies the window collection. Because Windows(0) is read first, the collection must
    ''' hold at least one window. strOverrideSize is only passed on, by reference, to each
    ''' AddWindowLimitation_Sizing_Overrideable call; this method never reads or assigns it itself.
    ''' </summary>
    Private Sub CalculateLimitations_RadiusGeo(ByVal common As VSACommon, ByRef strOverrideSize As String)

        ' strMsg, strMsg2, strMsg3 and strMsg4 carry message text from the point where a rule
        ' fires to the point where it is posted. In the glass-size section they are posted only
        ' after all windows have been scanned.
        Dim strMsg As String = ""
        ' blnlimitation, and blnlimitation4 below, act as "already posted" guards: a section
        ' checks the guard before posting and then sets it, so that section adds its message only
        ' once.
        Dim blnlimitation As Boolean = False
        ' blnsizes, blnlimit, blnlimit2 and blnlimit3 are "rule fired" flags. Their meaning
        ' changes from section to section, so each section clears them before use.
        Dim blnsizes As Boolean = False
        Dim blnlimit As Boolean = False
        Dim blnlimit2 As Boolean = False
        Dim blnlimit3 As Boolean = False
        Dim blnlimitation4 As Boolean = False
        Dim strMsg2 As String = ""
        Dim strMsg3 As String = ""
        Dim strMsg4 As String = ""
        '********************************************************************************************'
        'Get series
        '********************************************************************************************'
        Dim strSeriesName As String = common.Windows(0).SeriesName.ToString

        '********************************************************************************************'
        'Get unit type
        '********************************************************************************************'
        Dim strUnitType As String = _
            GetQuestionCurrentBackEndValue( _
            common.Windows(0), _
            "Unit", _
            "Unit Type", _
            True)

        '********************************************************************************************'
        'Radius Geo not available as Sterlings unless They are  a single hung Head Only. Limit window
        '********************************************************************************************'

        Dim blnDoubleHung As Boolean
        ' Set True when the first Sterling double-hung eyebrow is found. The loop then exits, so
        ' only one hard limitation is posted however many windows match.
        blnsizes = False
        For k As Integer = 0 To common.Windows.Count - 1
            Dim enummodel As WindowTypes
            enummodel = common.Windows(k).WindowType
            ' This section tests WindowType for the eyebrow kinds, while later sections test the
            ' Shape property of the same windows.
            blnDoubleHung = CC_IsDoubleHung(common.Windows(k))
            Dim strModel As String = GetQuestionCurrentBackEndValue(common.Windows(k), "Unit", "Model", True)

            ' All three parts must hold: the eyebrow WindowType, CC_IsDoubleHung True, and a model
            ' that equals "Sterling" or "XL Sterling" exactly. The model comparison is
            ' case-sensitive, so any other spelling passes this check.
            If (enummodel = WindowTypes.Eyebrow Or enummodel = WindowTypes.Eyebrow_Horizontal_Bar) And (blnDoubleHung = True) And (strModel = "Sterling" Or strModel = "XL Sterling") Then
                blnsizes = True
                Exit For
            End If
        Next

        If blnsizes = True Then
            ' This is a hard limitation, so strOverrideSize is not involved.
            AddWindowLimitation_Hard("Double Hung is not available as a Sterling Radius Head. Must select Single Hung.", common)
        End If

        '********************************************************************************************'
        'Radius Geo sizing limitations Less Than Radius - Per Sales!!!
        '********************************************************************************************'

        Dim drop As Single
        ' Filled in by reference from LookupDimAttr in the Ultra branch below.
        Dim lookupReturnCode As PricingReturnCodes

        Dim blnDouble As Boolean
        Dim blnSingle As Boolean
        Dim blnRadius As Boolean

        ' Both flags are cleared again at the top of each pass. This lets every window that fails
        ' post its own message, unlike the single-message first section.
        blnsizes = False
        blnlimit = False
        For k As Integer = 0 To common.Windows.Count - 1
            ' Holds the minimum frame radius for the current window. It is reset to 0 on each
            ' pass, and 0 skips the frame-radius comparison.
            Dim strRadialFactor As Single
            blnsizes = False
            blnlimit = False
            Dim blnCasement As Boolean
            ' These predicates are evaluated for each window before branching. The vinyl branch
            ' uses them to choose the minimum radius.
            blnDouble = CC_IsDoubleHungStudio(common.Windows(k))
            blnSingle = CC_IsSingleHungStudio(common.Windows(k))
            Dim blnDoubleT As Boolean = CC_IsDoubleHungTransom(common.Windows(k))
            Dim blnSingleT As Boolean = CC_IsSingleHungTransom(common.Windows(k))
            Dim blnSlidingdoorT As Boolean = CC_IsSlidingDoorTransom(common.Windows(k))
            blnRadius = CC_IsRadiusInSquareOut(common.Windows(k))
            blnCasement = CC_IsCasement(common.Windows(k))

            Dim strModel As String
            strModel = GetQuestionCurrentBackEndValue(common.Windows(k), "Unit", "Model", True)

            Dim strHinging As String
            strHinging = GetQuestionCurrentBackEndValue(common.Windows(k), "Unit", "Hinging", True)
            ' drop starts at -1 for every window, and only the Ultra exterior-door branch replaces
            ' it with a looked-up maximum.
            drop = -1

            Dim blnRadiusSize As Boolean
            blnRadiusSize = False

            ' Hinging "S" sets blnRadiusSize. The only effect is to skip the Latitude casement
            ' 14.5 case, so an S-hinged Latitude casement falls through to the 17.75 minimum.
            If strHinging = "S" Then
                blnRadiusSize = True
            End If

            '0 means no Drop Limitation
            strRadialFactor = 0
            '*****************************************************************************************************************
            'Vinyl
            '*****************************************************************************************************************

            If CC_IsVinyl(common.Windows(k)) Then
                ' Vinyl units are checked only when Shape is Radius_Head or
                ' Radius_Horizontal_Head. Other vinyl shapes keep a factor of 0 and post nothing
                ' from this branch.
                If common.Windows(k).Shape = WindowTypes.Radius_Head Or common.Windows(k).Shape = WindowTypes.Radius_Horizontal_Head Then
                    'Vinyl Geo:
                    'Sligle Hung, Double Hung, and Sliding Door Transoms  ____ Minimum Drop for Radius Geo is 11.75" (diagonal).
                    'Casement with Transom  ____ Minimum Drop for Radius Geo 14.5 (side).
                    'Casement without Transom  ____ Minimum 11.75".
                    'Sliding Door without Transom ____ Minimum Drop for Radius Geo 11.75" (diagonal).
                    'Single and Double Hung    ______   11.75"
                    'Casement Transom_________ 11.75"
                    'Casement ------------------------   14.5"
                    'Slider --------------------------   11.75"
                    If CC_Is4500Fixed(common.Windows(k)) Then
                        ' CC_Is4500Fixed is tested first, so a 4500 fixed unit gets 13.25 whatever
                        ' its series or operation type.
                        strRadialFactor = 13.25
                    Else
                        ' Example: a Windquest Series unit whose model contains "Narrow Profile"
                        ' gets 11.75, and so does a Latitude Series single-hung unit. Contains and
                        ' "=" are both case-sensitive here.
                        If (strSeriesName = "Windquest Series" AndAlso strModel.Contains("Narrow Profile")) OrElse ((strSeriesName = "Latitude Series") AndAlso (blnDouble Or blnDoubleT Or blnSingle Or blnSingleT Or blnSlidingdoorT)) Then
                            strRadialFactor = 11.75
                        ElseIf ((strSeriesName = "Latitude Series") AndAlso blnCasement) And Not blnRadiusSize Then
                            strRadialFactor = 14.5
                        ElseIf (strSeriesName = "Windquest Series" Or strSeriesName = "Latitude Series") Then
                            strRadialFactor = 17.75
                        End If
                    End If

                    '******************************************************************************
                    'Radius Geo not available in a frame radius smaller than...
                    '******************************************************************************
                    If strRadialFactor > 0 Then
                        ' A missing "Frame Radius" dimension, or one whose value is 0 or less,
                        ' skips the check. AndAlso stops Value from being read when the lookup
                        ' returned Nothing.
                        If (Not common.Windows(k).Dimensions("Frame Radius") Is Nothing) AndAlso (common.Windows(k).Dimensions("Frame Radius").Value > 0) Then
                            ' The comparison is strict. With a factor of 17.75, a frame radius of
                            ' 16 fires the rule, while 17.75 or 18 passes.
                            If common.Windows(k).Dimensions("Frame Radius").Value < strRadialFactor Then
                                blnsizes = True
                            End If
                        End If
                    End If
                End If

                '*****************************************************************************************************************
                'Ultravue: Radius Geo with Gothics
                '*****************************************************************************************************************
            ElseIf CC_IsUltra(common.Windows(k)) And CC_IsExteriorDoor(common.Windows(k)) Then
                'Ultravue Gothics do not have any Drop limitations; however max DLO by width applies
                If common.Windows(k).Shape = WindowTypes.Radius_Head Or common.Windows(k).Shape = WindowTypes.Radius_Horizontal_Head Then
                    'frame drop
                    drop = CSng( _
                                Me.DataAccess.LookupDimAttr _
                                ("Max", "4", common.Windows(k).Width, 0, lookupReturnCode))
                    ' The maximum drop comes from DataAccess.LookupDimAttr, keyed by "Max", "4"
                    ' and the window width, and is converted to Single. Every dimension displayed
                    ' as "Drop" is compared against it.
                    For Each objDim As Dimension In common.Windows(k).Dimensions
                        ' Example: if the lookup gives 20 and a "Drop" dimension is 22, blnlimit
                        ' is set. A drop equal to the maximum passes.
                        If objDim.DisplayName = "Drop" And objDim.Value > drop Then
                            blnlimit = True
                        End If
                    Next
                End If

                '*****************************************************************************************************************
                'Vista Lux: Radius Geo<  4500 units
                '*****************************************************************************************************************
            ElseIf CC_IsVistaLuxe(common.Windows(k)) Then
                ' Vista Luxe always uses 16, with no shape test, unlike the vinyl branch which
                ' first requires a radius-head shape.
                strRadialFactor = 16

                '******************************************************************************
                'Radius Geo not available in a frame radius smaller than...
                '******************************************************************************
                If strRadialFactor > 0 Then
                    ' "Frame Radius" takes priority. "Frame Minor Radius" is consulted only when
                    ' "Frame Radius" is missing or not positive. Example: Frame Radius 0 and Frame
                    ' Minor Radius 12 gives 12 < 16, so the rule fires.
                    If (Not common.Windows(k).Dimensions("Frame Radius") Is Nothing) AndAlso (common.Windows(k).Dimensions("Frame Radius").Value > 0) Then
                        If common.Windows(k).Dimensions("Frame Radius").Value < strRadialFactor Then
                            blnsizes = True
                        End If
                    ElseIf (Not common.Windows(k).Dimensions("Frame Minor Radius") Is Nothing) AndAlso (common.Windows(k).Dimensions("Frame Minor Radius").Value > 0) Then
                        ' Again a strict comparison: a minor radius of exactly 16 passes.
                        If common.Windows(k).Dimensions("Frame Minor Radius").Value < strRadialFactor Then
                            blnsizes = True
                        End If
                    End If
                End If
            End If

            ' The three branches form one If/ElseIf chain, so a window sets at most one of
            ' blnsizes and blnlimit. The factor is joined into the text: with 17.75 the message
            ' ends "Minimum frame radius is 17.75.", formatted by the current culture.
            If blnsizes = True Then
                strMsg = "Drop is greater than maximum drop. Minimum frame radius is " & strRadialFactor & "."
                AddWindowLimitation_Sizing_Overrideable(strMsg, common, strOverrideSize)
            End If
            ' Only the Ultra exterior-door branch sets this flag.
            If blnlimit = True Then
                strMsg = "Drop is greater than maximum drop."
                AddWindowLimitation_Sizing_Overrideable(strMsg, common, strOverrideSize)
            End If
        Next

        '********************************************************************************************'
        'Radius Geo standard widths Ultra only
        '********************************************************************************************'

        Dim enumhead As WindowTypes
        ' Gets the sub-unit count of each window for the single-unit test below.
        Dim subunitcount As Single
        blnsizes = False
        Dim strproduct As String
        Dim width As Single

        ' The loop exits at the first match, so this section posts at most one message.
        For k As Integer = 0 To common.Windows.Count - 1
            enumhead = common.Windows(k).WindowType
            subunitcount = common.Windows(k).SubUnits.Count
            strproduct = GetQuestionCurrentBackEndValue(common.Windows(k), "Unit", "Sash Material", True)
            width = 0
            width = common.Windows(k).Width
            ' Example: a Half_Round exterior door with one sub-unit, Sash Material "Extruded" and
            ' width 30 fires the rule. A width of 30.5 or more passes, as does a Sash Material
            ' value of exactly "Wood".
            If (enumhead = WindowTypes.Half_Round Or enumhead = WindowTypes.Eyebrow) And (subunitcount = 1) And CC_IsExteriorDoor(common.Windows(k)) And strproduct <> "Wood" And width < 30.5 Then
                blnsizes = True
                Exit For
            End If
        Next

        ' The message is overrideable, so it is posted through the strOverrideSize path rather
        ' than as a hard limit.
        If blnsizes = True Then
            strMsg = "Sash Material must be wood for single wide half circle shape."
            AddWindowLimitation_Sizing_Overrideable(strMsg, common, strOverrideSize)
        End If

        '********************************************************************************************'
        'Radius Geo sizing limitations Less size of box  On Casements/Awning
        '********************************************************************************************'

        blnlimitation = False
        ' In this section blnlimit and blnlimit2 are not cleared per window. The guards
        ' blnlimitation and blnlimitation4 keep the leg-height message and the operation note to
        ' one each, until a French casement or exterior door window clears blnlimitation and
        ' blnlimit.
        blnlimit = False
        blnlimit2 = False
        blnlimitation4 = False
        For k As Integer = 0 To common.Windows.Count - 1
            Dim blnCasement As Boolean
            Dim blnAwning As Boolean
            Dim blnFrenchCasement As Boolean
            Dim blnInCasement As Boolean
            Dim blnInFrenchCasement As Boolean
            Dim blnRadiusHead As Boolean
            Dim blnGeometric As Boolean
            Dim blnVinyl As Boolean

            ' strMsg is cleared per window so text from an earlier window cannot be posted for
            ' this one.
            strMsg = ""
            blnCasement = CC_IsCasement(common.Windows(k))
            blnAwning = CC_IsAwning(common.Windows(k))
            blnFrenchCasement = CC_IsFrenchCasement(common.Windows(k))
            blnInCasement = CC_IsInswingCasement(common.Windows(k))
            blnInFrenchCasement = CC_IsInswingFrenchCasement(common.Windows(k))
            blnRadiusHead = CC_IsRadiusHead(common.Windows(k))
            blnGeometric = CC_IsGeometric(common.Windows(k))
            blnVinyl = CC_IsVinyl(common.Windows(k))
            Dim strFacing As String
            Dim strHinging As String
            ' ToString on the Facing enum gives the member name, so the comparisons below match
            ' "Left" and "Right".
            strFacing = common.Windows(k).Facing.ToString

            ' The first branch takes casements, awnings and inswing casements that are neither
            ' French casement variant nor vinyl. The later ElseIf branches see only the windows
            ' this test rejects.
            If (blnCasement Or blnAwning Or blnInCasement) And (Not blnFrenchCasement) And (Not blnInFrenchCasement) And (Not blnVinyl) Then
                ' Hinging is read only inside each branch. The trapezoid long-leg check further
                ' down uses this value.
                strHinging = GetQuestionCurrentBackEndValue(common.Windows(k), "Unit", "Hinging", True)

                '*****************************************************************************************************************
                'Vista Lux: Geo with hinging right and left Casements, Awnings and Inswing Casements
                '*****************************************************************************************************************
                If (blnRadiusHead Or blnGeometric And (Not common.Windows(k).Shape.ToString.Contains("Octagon"))) And (strHinging = "L" Or strHinging = "R" Or strHinging = "V") Then
                    ' Entry needs hinging L, R or V, plus either CC_IsRadiusHead, or
                    ' CC_IsGeometric with a shape name that does not contain Octagon; And binds
                    ' tighter than Or. Each "Individual Frame Short Side" dimension is then
                    ' tested.
                    For Each objDim As Dimension In common.Windows(k).Dimensions
                        If objDim.DisplayName = "Individual Frame Short Side" Then
                            'VL Casements, Awnings, and Inswing Casements: Width must be smaller than or equal to 1.25 x the BS Height for Vue to operate correctly with Radius Head. 
                            'The outside frame of the casement should be smaller than or equal to the BS width x 1.25.
                            If objDim.Value < common.Windows(k).Width * 1.25 Then
                                ' Quarter shapes (by name), trapezoids and triangles under the
                                ' threshold fire the leg-height rule only when the hinging matches
                                ' the facing: L with Left here, R with Right in the next test.
                                If (common.Windows(k).Shape.ToString.Contains("Quarter") Or common.Windows(k).Shape = WindowTypes.Trapezoid Or common.Windows(k).Shape = WindowTypes.Triangle) And strHinging = "L" And strFacing = "Left" Then
                                    blnlimit = True
                                    'Limitation 1: VL Half Circle and Radius Head Quarter Circles: Minimum leg height must be 25.4.
                                    'Trapezoid and Triangles
                                    'Hinging on the Short Leg
                                    'Minimum Leg Height: 25.4"
                                ElseIf (common.Windows(k).Shape.ToString.Contains("Quarter") Or common.Windows(k).Shape = WindowTypes.Trapezoid Or common.Windows(k).Shape = WindowTypes.Triangle) And strHinging = "R" And strFacing = "Right" Then
                                    ' This is the mirror case: hinging R on a window facing Right.
                                    blnlimit = True
                                    'Limitation 1: VL Half Circle and Radius Head Quarter Circles: Minimum leg height must be 25.4.
                                    'Trapezoid and Triangles
                                    'Hinging on the Short Leg
                                    'Minimum Leg Height: 25.4"
                                ElseIf common.Windows(k).Shape.ToString.Contains("Quarter") Or common.Windows(k).Shape = WindowTypes.Trapezoid Or common.Windows(k).Shape = WindowTypes.Triangle Then
                                    ' Any other hinging and facing pair on these shapes leaves the
                                    ' dimension loop with no flag, so later short-side dimensions
                                    ' of this window are not examined.
                                    Exit For
                                Else
                                    ' All other shapes under the threshold fire the leg-height
                                    ' rule whatever their facing.
                                    blnlimit = True
                                End If
                            Else
                                ' A short side at or above 1.25 times the width does not block the
                                ' unit. It only queues the limited-operation note.
                                blnlimit2 = True
                                'Limitation 1: VL Half Circle and Radius Head Quarter Circles: Minimum leg height must be 25.4.
                                'Trapezoid and Triangles
                                'Hinging on the Short Leg
                                'Minimum Leg Height: 25.4"
                            End If
                        End If
                    Next

                    'Limitation 1: VL Half Circle and Radius Head Quarter Circles: Minimum leg height must be 25.4.
                    'Semi Circles
                    'Semi Circles are always hinged on the short leg
                    'Minimum Leg Height dimension: 25.4"
                ElseIf common.Windows(k).Shape.ToString.Contains("Octagon") And (strHinging = "L" Or strHinging = "R" Or strHinging = "V") Then
                    ' Octagons must be between 22 and 36 in both width and height, and each
                    ' failing octagon posts its own message. The under-minimum test runs first, so
                    ' a 20 x 40 unit gets only the under-minimum message.
                    If common.Windows(k).Width < 22 Or common.Windows(k).Height < 22 Then
                        strMsg = "Width\Height is under minimum : 22"" box size : 22-1/2"" rough opening."
                        AddWindowLimitation_Sizing_Overrideable(strMsg, common, strOverrideSize)
                    ElseIf common.Windows(k).Width > 36 Or common.Windows(k).Height > 36 Then
                        strMsg = "Width\Height is over maximum : 36"" box size : 36-1/2"" rough opening."
                        AddWindowLimitation_Sizing_Overrideable(strMsg, common, strOverrideSize)
                    End If
                End If


                ' This runs for every window in the branch, whatever the radius or octagon
                ' outcome, whenever the shape name contains "Trap".
                If common.Windows(k).Shape.ToString.Contains("Trap") Then
                    '*****************************************************************************************************************
                    'Limitation 3: VL Trapezoid, RH and QC Geometric: Instead of Hinging on the short leg, hinging left quarters on the long leg will prevent 
                    'the window from operating, so Hinging on the long leg will be unavailable.
                    '*****************************************************************************************************************
                    If (strHinging = "L" And strFacing = "Right") Or (strHinging = "R" And strFacing = "Left") Then

                        ' Hinging on the side opposite the facing means the long leg. Example:
                        ' hinging "L" with facing "Right" posts this message, one per matching
                        ' window.
                        strMsg = "Hinging on the Long Leg could interfere with operation."

                        AddWindowLimitation_Sizing_Overrideable(strMsg, common, strOverrideSize)
                    End If
                End If

                'add limitation
                If blnlimit = True And blnlimitation = False Then
                    ' The first window that fires the leg-height rule posts it. Later windows of
                    ' this branch are held back by the guard.
                    blnlimitation = True
                    strMsg = "Leg height must be greater than the box size width x 1.25 in order to operate."
                    AddWindowLimitation_Sizing_Overrideable(strMsg, common, strOverrideSize)
                End If

                'add limitation
                If blnlimit2 = True And blnlimitation4 = False Then
                    ' The limited-operation note is a manufacturer note, posted once through its
                    ' own guard blnlimitation4.
                    blnlimitation4 = True
                    AddWindowLimitation_ManufacturerNote("Some sizes and configurations may have limited operation.", common)
                End If

            ElseIf blnFrenchCasement Or blnInFrenchCasement Then
                ' Both flags are cleared for each French casement window, so every such window
                ' that fails posts its own message. This also reopens the leg-height guard for
                ' later casements.
                blnlimitation = False
                blnlimit = False

                '*****************************************************************************************************************
                'French Casement and Inswing French Casement with Radius Head hinged LR
                '*****************************************************************************************************************
                strHinging = GetQuestionCurrentBackEndValue(common.Windows(k), "Unit", "Hinging", True)

                ' The LR box-size rule applies to radius-head shapes other than Radius_Head.
                ' Division comes before subtraction. Example: width 40, height 50 gives 50 - 20 =
                ' 30, which is below 33, so the rule fires. Width 40, height 80 gives 60, which is
                ' not below 52.8, so it passes.
                If CC_IsRadiusHead(common.Windows(k)) And strHinging = "LR" And Not common.Windows(k).Shape = WindowTypes.Radius_Head Then
                    Dim boxwidth As Single
                    Dim boxheight As Single
                    boxwidth = common.Windows(k).Width
                    boxheight = common.Windows(k).Height
                    If boxheight - boxwidth / 2 < boxheight * 0.66 Then
                        blnlimit = True
                        strMsg = "(Boxsize Height - Boxsize Width / 2) must be greater than Boxsize Height x .66 for this unit to operate."
                    End If
                ElseIf CC_IsRadiusHead(common.Windows(k)) And strHinging = "LR" And common.Windows(k).Shape = WindowTypes.Radius_Head Then
                    ' A plain Radius_Head instead compares each "Individual Frame Short Side" with
                    ' 0.66 times the height. Example: height 60 makes the threshold 39.6.
                    For Each objDim As Dimension In common.Windows(k).Dimensions
                        If objDim.DisplayName = "Individual Frame Short Side" AndAlso objDim.Value < common.Windows(k).Height * 0.66 Then
                            blnlimit = True
                            strMsg = "Leg height must greater than the Box Size Height x .66 for this unit to operate."
                        End If
                    Next
                End If

                'add limitation
                If blnlimit = True And blnlimitation = False Then
                    ' Posts the message chosen by whichever rule fired, once per window because
                    ' the guard was cleared above.
                    blnlimitation = True
                    AddWindowLimitation_Sizing_Overrideable(strMsg, common, strOverrideSize)
                End If

            ElseIf blnAwning Then
                ' Given the earlier tests, this branch is reached only by vinyl awnings that are
                ' not French casements.
                blnlimit = False

                '*****************************************************************************************************************
                'Awning hardware
                '*****************************************************************************************************************
                Dim strHardware As String
                Dim strAwningModel As String
                strHardware = GetQuestionCurrentBackEndValue(common.Windows(k), "Hardware-Accessories", "Window Hardware", True)
                strAwningModel = GetQuestionCurrentBackEndValue(common.Windows(k), "Unit", "Model", True)

                ' Both strings must match exactly. The result is a note per window, not a sizing
                ' limit.
                If strAwningModel = "Push Out" And strHardware = "Single Point Lock w/ Euro Hinges" Then
                    blnlimit = True
                End If

                If blnlimit = True Then
                    AddWindowLimitation_ManufacturerNote("Hardware option may cause window to have limited operation.", common)
                End If

            ElseIf CC_IsExteriorDoor(common.Windows(k)) And (CC_IsHalfRound(common.Windows(k)) Or CC_IsQuarterRound(common.Windows(k))) Then
                ' Cleared per exterior door window, so each failing door posts one hard
                ' limitation.
                blnlimitation = False
                blnlimit = False

                '*****************************************************************************************************************
                'Exterior Door Half or Quarter Round with venting sidelites
                '*****************************************************************************************************************

                Dim strReturn As String = ""
                ' The Right Slab lookup result is kept apart from the Slab and Left Slab result.
                Dim strReturnRight As String = ""
                Dim strUnitOper As String
                Dim strSLOper As String
                strUnitOper = GetQuestionCurrentBackEndValue(common.Windows(k), "Unit", "Operation", True)
                strSLOper = GetQuestionCurrentBackEndValue(common.Windows(k), "Unit", "Sidelite Operation", True)
                strHinging = GetQuestionCurrentBackEndValue(common.Windows(k), "Unit", "Hinging", True)

                ' A venting sidelite adds "-L" or "-R" to the hinging code used as the lookup key.
                ' Example: "LR" with "Venting - Hinge Left" becomes "LR-L". Any other sidelite
                ' operation leaves the hinging code unchanged.
                Select Case strSLOper

                    Case "Venting - Hinge Left"

                        strHinging = strHinging & "-L"

                    Case "Venting - Hinge Right"

                        strHinging = strHinging & "-R"

                End Select

                strFacing = CStr(CInt(common.Windows(k).Facing))
                'frame drop
                drop = 0
                ' drop takes the value of the last "Individual Frame Short Side" dimension. If
                ' there is none it stays 0, and drop > 0 below then skips every sidelite check.
                For Each objDim As Dimension In common.Windows(k).Dimensions
                    If objDim.DisplayName = "Individual Frame Short Side" Then
                        drop = objDim.Value
                    End If
                Next

                ' Only sub-units of type SIDELITE are examined, and only while a positive drop was
                ' found.
                For Each item As Window In common.Windows(k).SubUnits

                    'If the unit is a sidelite
                    If item.SubUnitType = SubUnitTypes.SIDELITE And drop > 0 Then

                        Dim strSidelite As String

                        ' The sub-unit name selects the case. A name other than "Slab", "Left
                        ' Slab" or "Right Slab" posts nothing.
                        strSidelite = item.SubUnitName

                        'Venting - Hinge Left / Venting - Hinge Right (French Casement Drop)
                        If strUnitOper = "Outswing" Then

                            'Venting - Hinge Left
                            'Venting - Hinge Right
                            Select Case strSidelite
                                'Single Sidelite
                                Case "Slab"

                                    'look up the outswing French Casement hinging condition
                                    strReturn = PK_LookupAttribute(common.Windows(k), "202", strHinging, strSidelite, strUnitOper)

                                    ' PK_LookupAttribute is called with "202", the hinging key,
                                    ' the sidelite name and the operation, and the returned code
                                    ' decides the case. For a half round, any code other than "S"
                                    ' fires when the drop is below 62% of the height. Example:
                                    ' height 50 gives 31, so a drop of 30 with code "L" fires.
                                    If drop < common.Windows(k).Height * 0.62 And Not strReturn = "S" And CC_IsHalfRound(CType(common.Windows(k), Window)) Then
                                        blnlimit = True
                                    ElseIf drop < common.Windows(k).Height * 0.62 And strReturn = "L" And common.Windows(k).Facing = FacingTypes.Left And CC_IsQuarterRound(CType(common.Windows(k), Window)) Then
                                        blnlimit = True
                                    ElseIf drop < common.Windows(k).Height * 0.62 And strReturn = "R" And common.Windows(k).Facing = FacingTypes.Right And CC_IsQuarterRound(CType(common.Windows(k), Window)) Then
                                        blnlimit = True
                                    End If

                                Case "Left Slab"

                                    strReturn = PK_LookupAttribute(common.Windows(k), "202", strHinging, strSidelite, strUnitOper)

                                    ' A left sidelite on an outswing half round fires only when
                                    ' the code is "L".
                                    If drop < common.Windows(k).Height * 0.62 And strReturn = "L" And CC_IsHalfRound(CType(common.Windows(k), Window)) Then
                                        blnlimit = True
                                    ElseIf drop < common.Windows(k).Height * 0.62 And strReturn = "L" And common.Windows(k).Facing = FacingTypes.Left And CC_IsQuarterRound(CType(common.Windows(k), Window)) Then
                                        blnlimit = True
                                    ElseIf drop < common.Windows(k).Height * 0.62 And strReturn = "R" And common.Windows(k).Facing = FacingTypes.Right And CC_IsQuarterRound(CType(common.Windows(k), Window)) Then
                                        blnlimit = True
                                    End If

                                Case "Right Slab"

                                    strReturnRight = PK_LookupAttribute(common.Windows(k), "202", strHinging, strSidelite, strUnitOper)

                                    ' A right sidelite on an outswing half round fires only when
                                    ' the code is "R".
                                    If drop < common.Windows(k).Height * 0.62 And strReturnRight = "R" And CC_IsHalfRound(CType(common.Windows(k), Window)) Then
                                        blnlimit = True
                                    ElseIf drop < common.Windows(k).Height * 0.62 And strReturnRight = "L" And common.Windows(k).Facing = FacingTypes.Left And CC_IsQuarterRound(CType(common.Windows(k), Window)) Then
                                        blnlimit = True
                                    ElseIf drop < common.Windows(k).Height * 0.62 And strReturnRight = "R" And common.Windows(k).Facing = FacingTypes.Right And CC_IsQuarterRound(CType(common.Windows(k), Window)) Then
                                        blnlimit = True
                                    End If

                            End Select

                            'Venting - Hinge Left / Venting - Hinge Right (French Casement Drop)
                        ElseIf strUnitOper = "Inswing" Then

                            'Venting - Hinge Left
                            'Venting - Hinge Right
                            Select Case strSidelite
                                'Single Sidelite
                                Case "Slab"

                                    'look up the inswing French Casement hinging condition
                                    strReturn = PK_LookupAttribute(common.Windows(k), "202", strHinging, strSidelite, strUnitOper)

                                    ' The inswing single sidelite uses the same half-round test as
                                    ' outswing.
                                    If drop < common.Windows(k).Height * 0.62 And Not strReturn = "S" And CC_IsHalfRound(CType(common.Windows(k), Window)) Then
                                        blnlimit = True
                                    ElseIf drop < common.Windows(k).Height * 0.62 And strReturn = "R" And common.Windows(k).Facing = FacingTypes.Left And CC_IsQuarterRound(CType(common.Windows(k), Window)) Then
                                        blnlimit = True
                                    ElseIf drop < common.Windows(k).Height * 0.62 And strReturn = "L" And common.Windows(k).Facing = FacingTypes.Right And CC_IsQuarterRound(CType(common.Windows(k), Window)) Then
                                        blnlimit = True
                                    End If

                                Case "Left Slab"

                                    strReturn = PK_LookupAttribute(common.Windows(k), "202", strHinging, strSidelite, strUnitOper)

                                    ' An inswing left sidelite on a half round fires on "R", the
                                    ' reverse of outswing.
                                    If drop < common.Windows(k).Height * 0.62 And strReturn = "R" And CC_IsHalfRound(CType(common.Windows(k), Window)) Then
                                        blnlimit = True
                                    ElseIf drop < common.Windows(k).Height * 0.62 And strReturn = "R" And common.Windows(k).Facing = FacingTypes.Left And CC_IsQuarterRound(CType(common.Windows(k), Window)) Then
                                        blnlimit = True
                                    ElseIf drop < common.Windows(k).Height * 0.62 And strReturn = "L" And common.Windows(k).Facing = FacingTypes.Right And CC_IsQuarterRound(CType(common.Windows(k), Window)) Then
                                        blnlimit = True
                                    End If

                                Case "Right Slab"

                                    strReturnRight = PK_LookupAttribute(common.Windows(k), "202", strHinging, strSidelite, strUnitOper)

                                    ' An inswing right sidelite on a half round fires on "L", the
                                    ' reverse of outswing.
                                    If drop < common.Windows(k).Height * 0.62 And strReturnRight = "L" And CC_IsHalfRound(CType(common.Windows(k), Window)) Then
                                        blnlimit = True
                                    ElseIf drop < common.Windows(k).Height * 0.62 And strReturnRight = "R" And common.Windows(k).Facing = FacingTypes.Left And CC_IsQuarterRound(CType(common.Windows(k), Window)) Then
                                        blnlimit = True
                                    ElseIf drop < common.Windows(k).Height * 0.62 And strReturnRight = "L" And common.Windows(k).Facing = FacingTypes.Right And CC_IsQuarterRound(CType(common.Windows(k), Window)) Then
                                        blnlimit = True
                                    End If

                            End Select

                        End If

                    End If
                Next


                'add limitation
                If blnlimit = True And blnlimitation = False Then
                    ' Posted after all sidelites of this door have been checked, so a door with
                    ' several failing sidelites still gets one message.
                    blnlimitation = True
                    AddWindowLimitation_Hard("Leg height must greater than 62% of the box size height in order to operate.", common)
                End If

            End If


        Next

        '*************************************************************************************************
        'Radius Geo not available in Single or Double Hung in U2 Flapper
        '*************************************************************************************************
        Dim blnDH As Boolean
        Dim blnSH As Boolean
        Dim strModel2 As String
        Dim blnQR As Boolean
        Dim blnQBayWind As Boolean
        ' Neither flag is cleared per window, so only the first window that fails posts. After
        ' that, blnlimit stays True and the fallback for short segment lists is skipped for later
        ' windows.
        blnlimitation = False
        blnlimit = False

        For k As Integer = 0 To common.Windows.Count - 1
            blnDH = CC_IsDoubleHung(common.Windows(k))
            blnSH = CC_IsSingleHung(common.Windows(k))
            strModel2 = GetQuestionCurrentBackEndValue(common.Windows(k), "Unit", "Model", True)
            blnQR = CC_IsQuarterRound(CType(common.Windows(k), Window))
            blnQBayWind = CC_IsQuarterEyebrow(CType(common.Windows(k), Window))

            '*************************************************************************************************
            'Vista Lux: Radius Geo not available in Single or Double Hung in U2 Flapper
            '*************************************************************************************************
            If (blnDH Or blnSH) And (common.Windows(k).Width > 0) And (common.Windows(k).Height > 0) AndAlso (common.Windows(k).Shape <> WindowTypes.Rectangle) Then
                ' Only non-rectangular single-hung or double-hung units with positive width and
                ' height reach this point.
                strMsg2 = ""
                Dim strU2 As Single
                strU2 = 0
                ' Only sub-units named "Upper Glass" that have a first glass and a segment list
                ' are measured.
                For Each swin As Window In common.Windows(k).SubUnits
                    If swin.SubUnitName = "Upper Glass" AndAlso swin.glass.Count > 0 AndAlso (Not swin.glass(0) Is Nothing) AndAlso (Not swin.glass(0).GlassSegments Is Nothing) Then
                        For Each sging As Object In swin.glass(0).GlassSegments
                            ' A vertical line segment (StartX equals EndX) that does not end at
                            ' the glass height is taken as the short side. Segments are handled as
                            ' Object, so these properties are resolved at run time.
                            If sging.SegmentType.ToString() = "Line" AndAlso sging.StartX = sging.EndX AndAlso sging.EndY <> swin.glass(0).Height Then
                                strU2 = CSng(sging.Length)

                                ' Majesta, Magnum and Old World Classic need at least 3, and all
                                ' other models need at least 2. Example: a length of 2.5 fires for
                                ' Majesta but passes for other models, and 1.5 fires for all
                                ' models.
                                If (strU2 < 3) And (strModel2 = "Majesta" Or strModel2 = "Magnum" Or strModel2 = "Old World Classic") Then
                                    strMsg2 = "Upper Glass must have a minimum 3"" Short Side to allow the bottom sash to be installed properly."
                                    blnlimit = True
                                ElseIf (strU2 < 2) Then
                                    strMsg2 = "Upper Glass must have a minimum 2"" Short Side to allow the bottom sash to be installed properly."
                                    blnlimit = True
                                End If
                            End If
                        Next

                        'If segments do not exist:
                        If swin.glass(0).GlassSegments.Count < 4 And blnlimit = False Then
                            ' With fewer than four segments and nothing flagged yet, the message
                            ' is posted without a measurement. Its text is chosen by the same
                            ' model list.
                            If strModel2 = "Majesta" Or strModel2 = "Magnum" Or strModel2 = "Old World Classic" Then
                                strMsg2 = "Upper Glass must have a minimum 3"" Short Side to allow the bottom sash to be installed properly."
                                blnlimit = True
                            Else
                                strMsg2 = "Upper Glass must have a minimum 2"" Short Side to allow the bottom sash to be installed properly."
                                blnlimit = True
                            End If
                        End If
                    End If
                Next

                ' A single message covers the whole section, taken from the first window that
                ' fired.
                If blnlimit = True And blnlimitation = False Then
                    blnlimitation = True
                    AddWindowLimitation_Sizing_Overrideable(strMsg2, common, strOverrideSize)
                End If
            End If
        Next

        '********************************************************************************************'
        'Radius Geo glass size limitations
        '********************************************************************************************'
        blnsizes = False
        ' In the glass-size section, blnsizes carries the maximum-size text in strMsg, blnlimit
        ' the aspect-ratio text in strMsg2, blnlimit2 the rectangle text in strMsg3 and blnlimit3
        ' the transom minimum in strMsg4. All are gathered across every window and posted once
        ' after the loop.
        blnlimit = False
        blnlimit2 = False
        blnlimit3 = False

        strMsg2 = ""
        strMsg3 = ""
        strMsg4 = ""

        For k As Integer = 0 To common.Windows.Count - 1
            Dim glasswidth As Single
            Dim glassheight As Single
            Dim glassarea As Single
            Dim strGrilleApp As String
            Dim strGlass As String
            Dim strGlassThickness As String
            Dim blnDoorTransom As Boolean
            Dim blnSlidingDoorTransom As Boolean
            Dim blnLatitude As Boolean
            Dim blnLuxe As Boolean
            Dim blnLuxeDirectSet As Boolean
            Dim ModifyStilesAndRailsDim As Dimension
            Dim CallWidthDimVuLuxe As Dimension
            Dim CallHeightDimVuLuxe As Dimension
            Dim Is118ThickDBL As Boolean
            Dim CallWidth As String = ""
            Dim CallHeight As String = ""
            Dim sw As Window
            Dim IsStandAloneComponentPartsScreen As Boolean
            Dim IsStandAloneComponentPartsGlass As Boolean
            Dim enumVendor As String


            glasswidth = 0
            glassheight = 0
            glassarea = 0

            ' The grille application code is converted to its back-end value so it can be compared
            ' with "True Divided Lites" below.
            strGrilleApp = GetGrilleAppBackEndValue(common.Windows(k).Grilleapp)
            strGlass = GetQuestionCurrentBackEndValue(common.Windows(k), "Glass", "Glass", True)
            strGlassThickness = GetQuestionCurrentBackEndValue(common.Windows(k), "Glass", "Glass Thickness", True)
            blnDoorTransom = CC_IsSwingingDoorTransom(common.Windows(k))
            blnSlidingDoorTransom = CC_IsSlidingDoorTransom(common.Windows(k))
            blnLatitude = CC_IsLatitude(common.Windows(k))
            blnLuxe = CC_IsVistaLuxe(common.Windows(k))
            blnLuxeDirectSet = CC_IsVistaLuxeDirectSet(common.Windows(k))
            Is118ThickDBL = CC_Is118ThickDBL(common.Windows(k))
            ' Used only for the Vista Luxe swinging-door transom exception in the size gate below.
            ModifyStilesAndRailsDim = common.Windows(k).Dimensions("Modify Stiles and Rails")
            IsStandAloneComponentPartsScreen = CC_IsStandAloneComponentPartsScreen(common.Windows(k))
            IsStandAloneComponentPartsGlass = CC_IsStandAloneComponentPartsGlass(common.Windows(k))

            'Get width and height of units
            CallWidthDimVuLuxe = common.Windows(k).Dimensions("Call Width")
            ' A call size is read only when the dimension and its current answer both exist and
            ' are visible. Otherwise the string stays empty, and the gate below treats empty the
            ' same as "Custom".
            CallHeightDimVuLuxe = common.Windows(k).Dimensions("Call Height")
            If (Not CallWidthDimVuLuxe Is Nothing) AndAlso (CallWidthDimVuLuxe.Visible) AndAlso (Not CallWidthDimVuLuxe.CurrentAnswer Is Nothing) AndAlso CallWidthDimVuLuxe.CurrentAnswer.Visible Then
                CallWidth = CallWidthDimVuLuxe.CurrentAnswer.DisplayName
            End If
            If (Not CallHeightDimVuLuxe Is Nothing) AndAlso (CallHeightDimVuLuxe.Visible) AndAlso (Not CallHeightDimVuLuxe.CurrentAnswer Is Nothing) AndAlso CallHeightDimVuLuxe.CurrentAnswer.Visible Then
                CallHeight = CallHeightDimVuLuxe.CurrentAnswer.DisplayName
            End If

            'Get information from stand alone components if they exist
            Dim UnitHasStandAloneComponentPartsWithCustomGlass = False
            ' Any one sub-unit whose custom glass vendor is "Other" marks the whole unit, which
            ' then skips the size checks.
            If IsStandAloneComponentPartsGlass Then
                For Each sw In common.Windows(k).SubUnits
                    enumVendor = GetQuestionCurrentBackEndValue(sw, "Glass", "Custom Glass Type Vendor", True)
                    If enumVendor = "Other" Then UnitHasStandAloneComponentPartsWithCustomGlass = True
                Next
            End If

            'Custom height and custom width glass does not have size limitations
            If (CallWidth = "Custom" Or CallHeight = "Custom" Or CallWidth = "" Or CallHeight = "" Or blnLuxeDirectSet Or (blnLuxe AndAlso Not ModifyStilesAndRailsDim Is Nothing AndAlso Not ModifyStilesAndRailsDim.CurrentAnswer Is Nothing AndAlso ModifyStilesAndRailsDim.CurrentAnswer.ToString = "Yes" And CC_IsSwingingDoorTransom(common.Windows(k)))) AndAlso (Not strGlass.Contains("No Glass") And strGrilleApp <> "True Divided Lites" And strUnitType <> "Frame Only" And strUnitType <> "Screen Only" And Not IsStandAloneComponentPartsScreen And Not UnitHasStandAloneComponentPartsWithCustomGlass) Then

                ' Sizes are checked only for units with a Custom or empty call width or height,
                ' Vista Luxe direct set units, or Vista Luxe swinging-door transoms whose stiles
                ' and rails answer is "Yes". The unit must also have glass, no True Divided Lites,
                ' not be Frame Only or Screen Only (judged by the first window's unit type), and
                ' not use stand-alone screen or custom-vendor glass.
                For Each objGlass As Glass In common.Windows(k).glass
                    'length/width determines if sides of glass meet size limitations
                    glasswidth = objGlass.Width
                    glassheight = objGlass.Height
                    'area determines if glass area meets size limitations
                    glassarea = (glasswidth * glassheight) / 144

                    ' CC_Is118ThickDBL rectangles use their own limits: both sides over 94.03125,
                    ' or either side over 142.03125. Example: 100 x 90 passes, while 100 x 95
                    ' fires.
                    If Is118ThickDBL And objGlass.GlassShape = WindowTypes.Rectangle Then
                        If (glasswidth > 94.03125 And glassheight > 94.03125) Or (glasswidth > 142.03125) Or (glassheight > 142.03125) Then
                            strMsg = "Glass size cannot exceed 142 1/32"" x 94 1/32"" in Width/Height."
                            blnsizes = True
                        End If
                    Else
                        'Limitation 1: VL and VSA Geo (includes Victoria/Ridgecrest/Portfolio/Canyon) Non-Rectangle Units: Glass size cannot exceed 80” x 80” or 140” in Width/Height.
                        If ((glasswidth > 80 And glassheight > 80) Or (glasswidth > 140) Or (glassheight > 140)) And Not (blnLatitude And strGlassThickness = "Triple Glazed") And Not objGlass.GlassShape = WindowTypes.Rectangle Then
                            ' Non-rectangular glass fires when both sides exceed 80, or either
                            ' exceeds 140. Latitude triple-glazed units are exempt. Example: 85 x
                            ' 79 passes, while 85 x 81 fires.
                            strMsg = "Non-Rectangle glass size cannot exceed 80"" x 80"" or 140"" in Width/Height."
                            blnsizes = True
                        End If
                        'Limitation 2: VL and ELS Geo (includes Victoria/Ridgecrest/Canyon) Rectangular Units: Glass size cannot exceed 82” x 82” or 142” in Width\Height
                        If ((glasswidth > 82 And glassheight > 82) Or (glasswidth > 142) Or (glassheight > 142)) And Not (blnLatitude And strGlassThickness = "Triple Glazed") And objGlass.GlassShape = WindowTypes.Rectangle Then
                            ' Rectangular glass outside the thick-glass case uses 82 and 142 in
                            ' the same pattern, with the same Latitude triple-glazed exemption.
                            strMsg3 = "Rectangle glass size cannot exceed 82"" x 82"" or 142"" in Width/Height."
                            blnlimit2 = True
                        End If
                    End If

                    'Limitation 3: If aspect ratio (Width/Height) or (Height/Width) is greater than or equal to 12 display answer
                    'ALL
                    If glasswidth / glassheight >= 12 Or glassheight / glasswidth >= 12 Then
                        ' Example: 60 x 5 gives a ratio of exactly 12, so it fires. Single
                        ' division does not throw, so a zero side gives Infinity and fires, while
                        ' 0 x 0 gives NaN and passes.
                        strMsg2 = "Glass aspect ratio is greater than or equal to 12:1 and requires approval. Please contact Contoso for availability and pricing.  If approved, Unit will carry no warranty."
                        blnlimit = True
                    End If
                Next
            End If

            ' The transom minimum runs for every window, outside the size gate above. Example: a
            ' transom pane 3.5 wide fires.
            For Each objGlass As Glass In common.Windows(k).glass
                'length/width determines if sides of glass meet size limitations
                glasswidth = objGlass.Width
                glassheight = objGlass.Height

                'Limitation 4: VL and ELS Geo (includes Victoria/Ridgecrest/Canyon): Transom Short Side must be equal or greater than 4”
                If (blnDoorTransom Or blnSlidingDoorTransom) And (glasswidth < 4 Or glassheight < 4) Then
                    strMsg4 = "Glass size minimum is 4"""
                    blnlimit3 = True
                End If
            Next
        Next

        ' Each glass message is posted at most once, with the text from the last pane that fired
        ' that rule.
        If blnsizes = True Then
            blnlimitation = True
            AddWindowLimitation_Sizing_Overrideable(strMsg, common, strOverrideSize)
        End If

        If blnlimit = True Then
            blnlimitation = True
            AddWindowLimitation_Sizing_Overrideable(strMsg2, common, strOverrideSize)
        End If

        If blnlimit2 = True Then
            blnlimitation = True
            AddWindowLimitation_Sizing_Overrideable(strMsg3, common, strOverrideSize)
        End If

        If blnlimit3 = True Then
            blnlimitation = True
            AddWindowLimitation_Sizing_Overrideable(strMsg4, common, strOverrideSize)
        End If

        '*******************************************************************************************************************
        'Radius extruded door frame is not available in certain widths
        '*******************************************************************************************************************
        blnlimitation = False
        ' In the door-frame section, blnlimitation is not cleared inside the loop, so the frame
        ' message is posted only once. The wood-sash message, by contrast, is posted for each door
        ' that needs it.
        blnsizes = False
        blnlimitation4 = False
        blnlimit = False
        Dim strSashMaterial As String
        Dim strFrMaterial As String
        Dim strMsg6 As String

        For k As Integer = 0 To common.Windows.Count - 1
            Dim blnExteriorDoor As Boolean
            Dim blnHalfRound As Boolean
            strMsg = ""
            strMsg6 = ""
            blnExteriorDoor = CC_IsExteriorDoor(common.Windows(k))
            blnHalfRound = CC_IsHalfRound(common.Windows(k))
            ' blnRadius is recomputed here from Shape Radius_Head or Radius_Head_Horizontal_Bar,
            ' replacing the value set in the drop section.
            blnRadius = (common.Windows(k).Shape = WindowTypes.Radius_Head Or common.Windows(k).Shape = WindowTypes.Radius_Head_Horizontal_Bar)

            'If Ultra Exterior Door Half Round (limit will be removed when we next update the manuals and web) (Radius Head Not Possible, then Screen Paddle)
            'Radius extruded door frame not available in selected width.
            If (common.Windows(k).SeriesName.ToString = "Ultra Series" Or common.Windows(k).SeriesName.ToString = "Heritage Series") And blnExteriorDoor And (blnHalfRound Or blnRadius) Then
                ' This section applies to Ultra or Heritage exterior doors that are half round or
                ' radius head. CustomString with "ReturnRadiusFrameMaterial" returns a text, and
                ' "Not Possible" marks the frame as unavailable.
                strFrMaterial = CustomString("ReturnRadiusFrameMaterial", common, common.Windows(k))
                If strFrMaterial = "Not Possible" Then
                    blnsizes = True
                End If

                'If Ultra Exterior Door Half Round or Radius Head
                'Due to radius dimensions of this unit, Wood Sash Material must be selected.
                strSashMaterial = GetQuestionCurrentBackEndValue(common.Windows(k), "Unit", "Sash Material", True)
                ' The value from "ReturnRadiusSashMaterial" is compared with "Wood Sash" and then
                ' replaced by the display text before posting.
                strMsg6 = CustomString("ReturnRadiusSashMaterial", common, common.Windows(k))

                ' Fires only for Extruded sash when the frame material came back as something
                ' other than "Not Possible" or empty. A frame that is not possible gets the frame
                ' message instead of this one.
                If strSashMaterial = "Extruded" And strMsg6 = "Wood Sash" And strFrMaterial <> "Not Possible" And strFrMaterial <> "" Then
                    strMsg6 = "Due to radius dimensions of this unit, Wood Sash Material must be selected."
                    AddWindowLimitation_Sizing_Overrideable(strMsg6, common, strOverrideSize)
                    blnlimit = True
                End If

                ' blnsizes stays True once set, and the guard lets only the first such door post
                ' the frame message.
                If blnsizes = True And blnlimitation = False Then
                    blnlimitation = True
                    strMsg = "Radius extruded door frame not available in selected width."
                    AddWindowLimitation_Sizing_Overrideable(strMsg, common, strOverrideSize)
                End If
            End If
        Next

        '********************************************************************************************'
        'If hinge side of Half or Quarter Round is shorter
        '********************************************************************************************'
        blnlimitation = False
        ' As in the door-frame section, blnsizes is not cleared per window, so only the first
        ' offending half or quarter round posts, as a hard limitation.
        blnsizes = False

        Dim strMsg7 As String
        For k As Integer = 0 To common.Windows.Count - 1
            strMsg7 = ""

            If CC_IsHalfRound(common.Windows(k)) Then
                ' Example: a half round 40 wide needs a height of at least 20, so 19 fires.
                If common.Windows(k).Height < (common.Windows(k).Width / 2) Then
                    strMsg7 = "Frame Height must be at least half of the Frame Width."
                    blnsizes = True
                End If
            ElseIf CC_IsQuarterRound(common.Windows(k)) Then
                ' Example: a quarter round 30 wide needs a height of at least 30, so 29 fires.
                If common.Windows(k).Height < common.Windows(k).Width Then
                    strMsg7 = "Frame Height cannot be less than the Frame Width."
                    blnsizes = True
                End If
            End If
            If blnsizes = True And blnlimitation = False Then
                blnlimitation = True
                ' strMsg7 holds the text for the window that fired, because this is posted in the
                ' same pass.
                AddWindowLimitation_Hard(strMsg7, common)
            End If
        Next


        '********************************************************************************************'
        'Note always drop is daylight opening for all Radius In Square Out units
        '********************************************************************************************'
        blnlimitation = False
        ' The daylight-opening note is posted once, for the first radius-in-square-out window
        ' found.
        blnsizes = False
        Dim strMsg8 As String

        For k As Integer = 0 To common.Windows.Count - 1
            strMsg8 = ""
            ' Only windows for which CC_IsRadiusInSquareOut returns True set the flag. The note is
            ' informational and not a limit.
            If CC_IsRadiusInSquareOut(common.Windows(k)) Then
                strMsg8 = "Drop will always be Daylight Opening Drop for all radius in square out units."
                blnsizes = True
            End If
            If blnsizes = True And blnlimitation = False Then
                blnlimitation = True
                AddWindowLimitation_ManufacturerNote(strMsg8, common)
            End If
        Next

    End Sub

#End Region
End Class
