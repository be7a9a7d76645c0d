' Works out text values for reporting on configured window and door units, from the answers to
' configuration questions and from product-type checks. One function picks up to four part codes
' for a component-part line and returns the slot named by its caller. Another builds a prefix and
' a shape suffix and passes them, with the nominal size, to an attribute lookup that yields a sash
' size. A third maps the product type and part answers to a sub-group identifier string. The three
' functions use only locals and read their inputs from the window passed in, so none depends on
' another having run first.
Partial Public Class CSSharedFunctions
    Inherits VSAPKLibrary

#Region "Reporting"

    ''' <summary>
    ''' Fills all four part slots on every call and then returns only the one named by strReturn
    ''' ("Part1" to "Part4"; the match is exact and case sensitive, and any other key gives ""), so
    ''' getting all four slots takes four calls that each repeat every lookup.
    ''' </summary>
    Private Shared Function ComponentPartsNeeded(ByVal oCommon As VSACommon, ByVal oWindow As Window, ByVal strReturn As String)

        Dim oDoor As AVSAWrapping
        ' Follows ParentWindow links up to the outermost window, because the door-level casing
        ' questions below are read from the wrapping attached to that top window and not from a
        ' nested sub-window; a window two levels deep climbs twice.
        Dim oTopParent As Window = oWindow
        Do
            If oTopParent.ParentWindow IsNot Nothing Then
                oTopParent = oTopParent.ParentWindow
            Else
                Exit Do
            End If
        Loop
        oDoor = oTopParent.ParentWrapping

        Dim strSeriesName As String = oWindow.SeriesName

        ' The "Which Piece" answer drives the casing branches; the values tested below are
        ' "Complete Set", "Head", "Left", "Right" and "Sill".
        Dim strExtCasing As String = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Which Piece")

        ' These Casing-Jambs-Trim answers come from the top-level wrapping rather than the window,
        ' and they feed the casing slot, the sill nosing slot and the backband and backbevel
        ' flags.
        Dim strExtFinCasing As String = GetQuestionCurrentBackEndValue(oDoor, "Casing-Jambs-Trim", "Exterior Casing/Accessories", True)
        Dim strInteriorFinCasing As String = GetQuestionCurrentBackEndValue(oDoor, "Casing-Jambs-Trim", "Interior Casing/Accessories", True)
        Dim strSillNosing As String = GetQuestionCurrentBackEndValue(oDoor, "Casing-Jambs-Trim", "Sill Nosing", True)
        Dim strBackBevel As String = GetQuestionCurrentBackEndValue(oDoor, "Casing-Jambs-Trim", "Back Bevel", True)
        Dim strBackBand As String = GetQuestionCurrentBackEndValue(oDoor, "Casing-Jambs-Trim", "Back Band", True)
        ' The Component Part answer is compared exactly for sliding doors, searched by substring
        ' for casement stops, and used raw as the slot 1 fallback.
        Dim strWholePartVariable As String = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Component Part")
        Dim boolIsSlidingDoor As Boolean = CC_IsSlidingDoor(oWindow)
        Dim boolIsOneWide As Boolean = CC_IsOneWide(oWindow)
        Dim boolIsTwoWide As Boolean = CC_IsTwoWide(oWindow)
        Dim boolIsThreeWide As Boolean = CC_IsThreeWide(oWindow)
        Dim boolIsFourWide As Boolean = CC_IsFourWide(oWindow)
        Dim boolIsComponentPartsExtCasing As Boolean = CC_IsComponentPartsExtCasing(oWindow)
        Dim boolIsComponentPartsIntCasing As Boolean = CC_IsComponentPartsIntCasing(oWindow)
        Dim boolIsComponentPartsStopsOperatorCover As Boolean = CC_IsComponentPartsStopsOperatorCover(oWindow)
        Dim boolIsWindow = CC_IsWindow(oWindow)
        Dim boolIsCasementProduct As Boolean = CC_IsCasementProduct(oWindow)

        Dim strReturn1 As String = ""
        Dim strReturn2 As String = ""
        Dim strReturn3 As String = ""
        Dim strReturn4 As String = ""
        ' Sliding door parts are resolved only when the part is neither exterior nor interior
        ' casing; casing parts take slot 1 from the door-level casing answers further down
        ' instead.
        If boolIsSlidingDoor And boolIsComponentPartsExtCasing = False And boolIsComponentPartsIntCasing = False Then
            ' Interior Stop traces: a three-wide unit outside the named series with a complete set
            ' gives 4631, 4599 and 4598 in slots 1 to 3; a two-wide or four-wide complete set
            ' gives 4599 and 4598. The series name matters only for one-wide and three-wide units.
            If strWholePartVariable = "Interior Stop" Then
                If strExtCasing = "Complete Set" Then
                    If boolIsOneWide And strSeriesName <> "Ultra Series" Then
                        strReturn1 = "4631"
                    ElseIf boolIsOneWide And strSeriesName = "Ultra Series" Then
                        strReturn1 = "4636"
                    ElseIf boolIsThreeWide And strSeriesName <> "Ultra Series" Then
                        strReturn1 = "4631"
                        strReturn2 = "4599"
                        strReturn3 = "4598"
                    ElseIf boolIsThreeWide And strSeriesName = "Ultra Series" Then
                        strReturn1 = "4636"
                        strReturn2 = "4599"
                        strReturn3 = "4598"
                    ElseIf boolIsTwoWide Or boolIsFourWide Then
                        strReturn1 = "4599"
                        strReturn2 = "4598"
                    End If
                ElseIf strExtCasing <> "Complete Set" Then
                    If boolIsOneWide And strSeriesName <> "Ultra Series" Then
                        strReturn1 = "4631"
                    ElseIf boolIsOneWide And strSeriesName = "Ultra Series" Then
                        strReturn1 = "4636"
                    ElseIf boolIsThreeWide And strSeriesName <> "Ultra Series" Then
                        strReturn1 = "4631"
                        strReturn2 = "4599"
                        strReturn3 = "4598"
                    ElseIf boolIsThreeWide And strSeriesName = "Ultra Series" Then
                        strReturn1 = "4636"
                        strReturn2 = "4599"
                        strReturn3 = "4598"
                    ElseIf boolIsTwoWide Or boolIsFourWide Then
                        If strExtCasing <> "Head" Then
                            strReturn1 = "4599"
                        Else
                            strReturn1 = "4598"
                        End If
                    End If
                End If
            ElseIf strWholePartVariable = "Extension Jamb Base" Then
                If strExtCasing = "Complete Set" Then
                    strReturn1 = "4607"
                    strReturn2 = "4611"
                    strReturn3 = "4606"
                ElseIf strExtCasing = "Head" Then
                    strReturn1 = "4607"
                ElseIf strExtCasing = "Left" Or strExtCasing = "Right" Then
                    strReturn1 = "4606"
                ElseIf strExtCasing = "Sill" Then
                    strReturn1 = "4611"
                End If
            ElseIf strWholePartVariable = "Screen Channel" Then
                If strSeriesName = "Classic Series" Then
                    strReturn1 = "B5033"
                Else
                    strReturn1 = "B1025"
                End If
            End If
        End If
        ' This block runs whether or not the sliding door block ran, so any slot 1 value it sets
        ' replaces one chosen above.
        If boolIsCasementProduct Then
            If boolIsComponentPartsStopsOperatorCover Then
                ' Codes are found with Contains in a fixed order, so the first listed code present
                ' in the answer wins: an answer holding both "4058" and "4631" yields "4058".
                ' Reordering these tests changes the results.
                If strExtCasing <> "Sill" Then
                    'First return
                    If strWholePartVariable.Contains("4057") Then
                        strReturn1 = "4057"
                    ElseIf strWholePartVariable.Contains("4058") Then
                        strReturn1 = "4058"
                    ElseIf strWholePartVariable.Contains("4060") Then
                        strReturn1 = "4060"
                    ElseIf strWholePartVariable.Contains("4061") Then
                        strReturn1 = "4061"
                    ElseIf strWholePartVariable.Contains("4071") Then
                        strReturn1 = "4071"
                    ElseIf strWholePartVariable.Contains("4074") Then
                        strReturn1 = "4074"
                    ElseIf strWholePartVariable.Contains("4083") Then
                        strReturn1 = "4083"
                    ElseIf strWholePartVariable.Contains("4089") Then
                        strReturn1 = "4089"
                    ElseIf strWholePartVariable.Contains("4090") Then
                        strReturn1 = "4090"
                    ElseIf strWholePartVariable.Contains("4144") Then
                        strReturn1 = "4144"
                    ElseIf strWholePartVariable.Contains("4631") Then
                        strReturn1 = "4631"
                    ElseIf strWholePartVariable.Contains("4636") Then
                        strReturn1 = "4636"
                    ElseIf strWholePartVariable.Contains("4678") Then
                        strReturn1 = "4678"
                    ElseIf strWholePartVariable.Contains("4203") Then
                        strReturn1 = "4203"
                    ElseIf strWholePartVariable.Contains("4204") Then
                        strReturn1 = "4204"
                    End If
                End If

                ' A complete set also fills slot 2 from a second list of codes. An answer holding
                ' "4061" but neither "4056" nor "4063" puts "4061" in both slot 1 and slot 2.
                If strExtCasing = "Complete Set" Then
                    'Second return
                    If strWholePartVariable.Contains("4056") Then
                        strReturn2 = "4056"
                    ElseIf strWholePartVariable.Contains("4063") Then
                        strReturn2 = "4063"
                    ElseIf strWholePartVariable.Contains("4061") Then
                        strReturn2 = "4061"
                    ElseIf strWholePartVariable.Contains("4071") Then
                        strReturn2 = "4071"
                    ElseIf strWholePartVariable.Contains("4144") Then
                        strReturn2 = "4144"
                    ElseIf strWholePartVariable.Contains("4205") Then
                        strReturn2 = "4205"
                    End If
                End If

                ' For a sill only slot 1 is set. It searches the second list's codes first and
                ' then the first list's, so an answer holding "4056" and "4057" yields "4056"
                ' here, while other pieces would get "4057".
                If strExtCasing = "Sill" Then
                    'First return
                    If strWholePartVariable.Contains("4056") Then
                        strReturn1 = "4056"
                    ElseIf strWholePartVariable.Contains("4063") Then
                        strReturn1 = "4063"
                    ElseIf strWholePartVariable.Contains("4061") Then
                        strReturn1 = "4061"
                    ElseIf strWholePartVariable.Contains("4071") Then
                        strReturn1 = "4071"
                    ElseIf strWholePartVariable.Contains("4144") Then
                        strReturn1 = "4144"

                    ElseIf strWholePartVariable.Contains("4057") Then
                        strReturn1 = "4057"
                    ElseIf strWholePartVariable.Contains("4058") Then
                        strReturn1 = "4058"
                    ElseIf strWholePartVariable.Contains("4060") Then
                        strReturn1 = "4060"
                    ElseIf strWholePartVariable.Contains("4061") Then
                        strReturn1 = "4061"
                    ElseIf strWholePartVariable.Contains("4071") Then
                        strReturn1 = "4071"
                    ElseIf strWholePartVariable.Contains("4074") Then
                        strReturn1 = "4074"
                    ElseIf strWholePartVariable.Contains("4083") Then
                        strReturn1 = "4083"
                    ElseIf strWholePartVariable.Contains("4089") Then
                        strReturn1 = "4089"
                    ElseIf strWholePartVariable.Contains("4090") Then
                        strReturn1 = "4090"
                    ElseIf strWholePartVariable.Contains("4144") Then
                        strReturn1 = "4144"
                    ElseIf strWholePartVariable.Contains("4631") Then
                        strReturn1 = "4631"
                    ElseIf strWholePartVariable.Contains("4636") Then
                        strReturn1 = "4636"
                    ElseIf strWholePartVariable.Contains("4678") Then
                        strReturn1 = "4678"
                    ElseIf strWholePartVariable.Contains("4205") Then
                        strReturn1 = "4205"
                    ElseIf strWholePartVariable.Contains("4204") Then
                        strReturn1 = "4204"
                    ElseIf strWholePartVariable.Contains("4083") Then
                        strReturn1 = "4083"
                    End If
                End If
            End If
        End If
        ' Casing parts take slot 1 straight from the door-level casing answer and replace anything
        ' set above; when both casing flags are true, the exterior answer wins.
        If boolIsComponentPartsExtCasing Then
            strReturn1 = strExtFinCasing
        ElseIf boolIsComponentPartsIntCasing Then
            strReturn1 = strInteriorFinCasing
        End If
        ' When no rule picked a code, slot 1 reports the raw Component Part answer, so an unmapped
        ' part still shows its own name; an empty answer stays empty.
        If strReturn1 = "" And Not boolIsComponentPartsExtCasing And Not boolIsComponentPartsIntCasing Then
            strReturn1 = strWholePartVariable
        End If

        ' Slot 2 takes the sill nosing only for exterior casing on a window with an actual nosing
        ' selected, and it replaces any slot 2 code set by the casement complete-set list.
        If boolIsComponentPartsExtCasing AndAlso boolIsWindow And boolIsComponentPartsExtCasing And strSillNosing <> "" And strSillNosing <> "No Sill Nosing" Then
            strReturn2 = strSillNosing
        End If

        ' The backband and backbevel slots ignore the part type, so they can overwrite slot 3 from
        ' the sliding door rules: a three-wide interior stop with backband and non-beaded casing
        ' reports "Backband" instead of 4598. Backband is tested by substring, but backbevel needs
        ' an exact "Yes".
        If strBackBand.Contains("Yes") And Not strExtFinCasing.Contains("Beaded") Then
            strReturn3 = "Backband"
        End If

        If strBackBevel = "Yes" AndAlso strExtFinCasing <> "Standard Brickmould" Then
            strReturn4 = "Backbevel"
        End If

        Select Case strReturn
            Case "Part1"
                Return strReturn1
            Case "Part2"
                Return strReturn2
            Case "Part3"
                Return strReturn3
            Case "Part4"
                Return strReturn4
            Case Else
                Return ""

        End Select
    End Function
    ''' <summary>
    ''' Returns "Oversized" as it stands without any lookup; any other nominal size is resolved
    ''' through PK_LookupAttribute using a product prefix and a shape suffix built below.
    ''' </summary>
    Private Shared Function DetermineSashSize(ByVal oWindow As Window) As String

        Dim strReturnSize As String = ""
        Dim strNominalSize As String = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Nominal Size", False)
        Dim strModel As String = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Model")

        If strNominalSize = "Oversized" Then
            strReturnSize = strNominalSize
        Else
            Dim strPrefix As String = ""
            ' The suffix stays "-" unless the unit is a standard round top with one of the listed
            ' shapes.
            Dim strThirdPart As String = "-"

            ' The first matching product check sets the prefix, so the order of these tests
            ' matters; if none match, the prefix stays "" and the lookup still runs with it.
            If CC_IsCasement(oWindow) Then
                strPrefix = "CS"
            ElseIf CC_IsAwning(oWindow) Then
                strPrefix = "AWN"
            ElseIf CC_IsFrenchCasement(oWindow) Then
                strPrefix = "FC"
            ElseIf CC_IsCasementAwningPicture(oWindow) Then
                strPrefix = "CSP"
            ElseIf CC_IsCasementAwningTransom(oWindow) Then
                strPrefix = "CST"
            ElseIf CC_IsCasementBay(oWindow) Then
                strPrefix = "CSBAY"
            ElseIf CC_IsCasementBow(oWindow) Then
                strPrefix = "CSBOW"
            ElseIf CC_IsInswingCasement(oWindow) Then
                strPrefix = "IC"
            ElseIf CC_IsInswingFrenchCasement(oWindow) Then
                strPrefix = "IFC"
            ElseIf CC_IsDoubleHung(oWindow) Or CC_IsSingleHung(oWindow) Or CC_IsSashKit(oWindow) Then
                strPrefix = "DH"
            ElseIf CC_IsDoubleSingleHungStudio(oWindow) Then
                strPrefix = "DHS"
            ElseIf CC_IsDoubleSingleHungTransom(oWindow) Then
                strPrefix = "DHT"
            ElseIf CC_IsDoubleHungStudio(oWindow) Then
                strPrefix = "VDHS"
            ElseIf CC_IsDoubleHungTransom(oWindow) Then
                strPrefix = "VDHT"
            ElseIf CC_IsSingleHungStudio(oWindow) Then
                strPrefix = "VSHS"
            ElseIf CC_IsSingleHungTransom(oWindow) Then
                strPrefix = "VSHT"
            ElseIf CC_IsDoubleHungBay(oWindow) Or CC_IsSingleHungBay(oWindow) Then
                strPrefix = "DHBAY"
            ElseIf CC_IsDoubleSlider(oWindow) Or CC_IsSingleSlider(oWindow) Then
                strPrefix = "SL"
            ElseIf CC_IsTripleSlider(oWindow) Or CC_IsPictureSlider(oWindow) Then
                strPrefix = "TSL" 'or PS as previous models or SSTL for small format triple
            ElseIf CC_IsTiltTurn(oWindow) Then
                strPrefix = "TT"
            ElseIf CC_IsExteriorDoor(oWindow) Then
                strPrefix = "XD"
            ElseIf CC_IsSwingingDoorTransom(oWindow) Then
                strPrefix = "XDT"
            ElseIf CC_IsSlidingDoor(oWindow) Then
                strPrefix = "SP"
            ElseIf CC_IsSlidingDoorTransom(oWindow) Then
                strPrefix = "SPT"
            ElseIf CC_IsLiftandSlide(oWindow) Then
                strPrefix = "LS"
            ElseIf CC_IsInteriorDoor(oWindow) Then
                strPrefix = "ID"
            End If

            ' Round tops map their shape to a suffix; a full circle counts as "HC" only on vinyl,
            ' and any shape not listed keeps "-".
            If CC_IsStandardRoundTop(oWindow) Then
                If oWindow.Shape = WindowTypes.Segmental Then
                    strThirdPart = "SEG"
                ElseIf (oWindow.Shape = WindowTypes.Half_Circle) Or (oWindow.Shape = WindowTypes.CircleStandard) Or (CC_IsVinyl(oWindow) And oWindow.Shape = WindowTypes.Full_Circle) Then
                    strThirdPart = "HC"
                ElseIf oWindow.Shape = WindowTypes.Quarter_Circle Or oWindow.Shape = WindowTypes.RADIUSQUARTERCIRCLE Then
                    strThirdPart = "QC"
                ElseIf oWindow.Shape = WindowTypes.EyeBrow Or oWindow.Shape = WindowTypes.EYEBROW_FIXED Then
                    strThirdPart = "EH"
                ElseIf oWindow.Shape = WindowTypes.QuarterSegmental Or oWindow.Shape = WindowTypes.QuarterSegmentalFixed Then
                    strThirdPart = "QS"
                ElseIf oWindow.Shape = WindowTypes.FanLight Then
                    strThirdPart = "FC"
                ElseIf oWindow.Shape = WindowTypes.Oval Then
                    strThirdPart = "OV"
                ElseIf oWindow.Shape = WindowTypes.Venetian Or oWindow.Shape = WindowTypes.RADIUS_VENETIAN Then
                    strThirdPart = "GT" 'gothic
                ElseIf oWindow.Shape = WindowTypes.Octagon Then
                    strThirdPart = "OCTA"
                End If

                ' Round tops then normalise the prefix: casement picture and transom share "CST",
                ' with two vinyl variants chosen by a series-name substring; studio and transom
                ' hung prefixes collapse to their transom form; and vinyl door and patio transoms
                ' gain a leading "V".
                If (strPrefix = "CSP" Or strPrefix = "CST") And CC_IsVinyl(oWindow) And oWindow.SeriesName.Contains("Latitude") Then
                    strPrefix = "VCST"
                ElseIf (strPrefix = "CSP" Or strPrefix = "CST") And CC_IsVinyl(oWindow) And oWindow.SeriesName.Contains("Windquest") Then
                    strPrefix = "VKCST"
                ElseIf (strPrefix = "CSP" Or strPrefix = "CST") Then
                    strPrefix = "CST"
                ElseIf strPrefix = "DHS" Or strPrefix = "DHT" Then
                    strPrefix = "DHT"
                ElseIf strPrefix = "VDHS" Or strPrefix = "VDHT" Then
                    strPrefix = "VDHT"
                ElseIf strPrefix = "VSHS" Or strPrefix = "VSHT" Then
                    strPrefix = "VSHT"
                ElseIf strPrefix = "XDT" And CC_IsVinyl(oWindow) Then
                    strPrefix = "VXDT"
                ElseIf strPrefix = "SPT" And CC_IsVinyl(oWindow) Then
                    strPrefix = "VSPT"
                End If


                ' Oval and fan shapes replace the product prefix with "-", so these round tops
                ' look up the same way for every product. The suffix "FC" set here is separate
                ' from the French casement prefix "FC".
                If (strThirdPart = "OV") Or (strThirdPart = "FC") Then
                    strPrefix = "-"
                End If
                ' Adds the model marker only while the prefix is still "SPT", which means a
                ' non-vinyl patio transom round top whose shape is not oval or fan.
                If (strPrefix = "SPT") And strModel = "Viewport" Then
                    strPrefix = "SPT-VP"
                End If
            End If

            ' Every size other than "Oversized" reaches this lookup, including round-top keys such
            ' as prefix "-" with suffix "OV".
            strReturnSize = CommonConstants.PK_LookupAttribute(oWindow, "181", strNominalSize, strPrefix, strThirdPart)
        End If
        Return strReturnSize
    End Function
    ''' <summary>
    ''' Builds a sub-group name in stages: a base name from the first matching product check, with
    ''' the panel count appended for multi-panel families, then SASH, BEAD or "-R" suffixes from the
    ''' part answers. A stand-alone or other part finally overrides everything with
    ''' "CONFIG/COMPONENTS".
    ''' </summary>
    Private Shared Function GetSubUnitTypeGroupID(ByVal oWindow As Window) As String

        Dim strSGName As String = ""
        ' Stays 0 when the layout question is absent, which gives names like "MULTI0". A whole
        ' value joins without any decimals, so 4 gives "SLDDOOR4".
        Dim dblLSSCnt As Single = 0

        Dim boolIsVinyl As Boolean = CC_IsVinyl(oWindow)
        Dim boolIsComponentPartsPDLKit = CC_IsComponentPartsPDLKit(oWindow)
        Dim boolIsComponentPartsGlazingBead = CC_IsComponentPartsGlazingBead(oWindow)
        Dim boolIsComponentPartsHardware = CC_IsComponentPartsHardware(oWindow)
        Dim boolIsComponentPartsWeatherstrip = CC_IsComponentPartsWeatherstrip(oWindow)

        Dim strTransomFrames As String = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Number of Sash in Transom Frame")
        Dim strWholePartVariable = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Component Part")
        Dim strUnitType As String = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Unit Type")
        Dim strHinging As String = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Hinging")
        Dim boolIsStandAloneConfiguredHardwareParts = CC_IsStandAloneConfiguredHardwareParts(oWindow)
        Dim boolIsStandAloneComponentPartsWoodPart = CC_IsStandAloneComponentPartsWoodPart(oWindow)
        Dim boolIsOtherPart = CC_IsOtherPart(oWindow)


        If oWindow.ParentWindowset.LayoutQuestions("Number of Panels Wide") IsNot Nothing Then
            dblLSSCnt = oWindow.ParentWindowset.LayoutQuestions("Number of Panels Wide").CurrentFloatValue
        End If
        If CC_IsSingleSliding(oWindow) Then
            strSGName = "SS1"
        ElseIf CC_IsForgentSlidingWindow(oWindow) Then
            strSGName = "SL"
        ElseIf CC_IsDoubleSliding(oWindow) Then
            strSGName = "DS1"
        ElseIf CC_IsTripleSliding(oWindow) Then
            strSGName = "TS1"
        ElseIf CC_IsQuadSliding(oWindow) Then
            strSGName = "QS1"
            'Product types return incorrect groups, so to be sold products return MULTI, done as per CC_IsMultiSlide
        ElseIf CC_IsLiftandSlide(oWindow) Then
            strSGName = "MULTI" & dblLSSCnt
        ElseIf CC_IsMultiSlide(oWindow) Then
            strSGName = "MULTI" & dblLSSCnt
        ElseIf CC_IsFoldingDoorOrWindow(oWindow) Then
            strSGName = "MULTI" & dblLSSCnt
            'Door logic split up to account for interior and exterior sliding patio doors, as well as
            'tilt slide doors.
        ElseIf CC_IsInteriorBifoldDoor(oWindow) Then
            strSGName = "BIFOLD" & dblLSSCnt
        ElseIf CC_IsSlidingDoor(oWindow) And Not (strHinging = "AFA" And strUnitType = "Screen Only") Then
            strSGName = "SLDDOOR" & dblLSSCnt
        ElseIf CC_IsSlidingDoor(oWindow) And strHinging = "AFA" And (strUnitType = "Screen Only") Then
            strSGName = "SLDDOOR" & dblLSSCnt & "AFA"
        ElseIf CC_IsTiltSlideDoor(oWindow) Then
            strSGName = "SLDDOOR" & dblLSSCnt
        ElseIf oWindow.ProductType.ToString().Contains("Door") And Not oWindow.ProductConfiguration = ProductConfigurations.Screen_Only Then
            strSGName = "DOOR" & dblLSSCnt
        ElseIf strTransomFrames = "2 Sash in 1 Frame" Or CC_IsDoubleSlider(oWindow) Then
            strSGName = "SL"
            Dim strReverse As String = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Reverse Operation")
            If strReverse = "Yes" Then
                strSGName = strSGName & "-R"
            End If
        ElseIf CC_IsDoubleHung(oWindow) Or (CC_IsDoubleHungBay(oWindow) And oWindow.ProductType = ProductTypes.Tripple_Hung_3Lite) Or CC_IsPocketWindow(oWindow) Or CC_IsSashKit(oWindow) Then
            strSGName = "DH"
        ElseIf CC_IsSingleHung(oWindow) Or (CC_IsSingleHungBay(oWindow) And oWindow.ProductType = ProductTypes.Single_Hung) Then
            If boolIsVinyl = True Then
                strSGName = "VSH"
            Else
                strSGName = "DH"
            End If
        ElseIf CC_IsSingleSlider(oWindow) Then
            strSGName = "VSSL"
            Dim strReverse As String = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Reverse Operation")
            If strReverse = "Yes" Then
                strSGName = strSGName & "-R"
            End If
        ElseIf CC_IsTripleSlider(oWindow) Then
            strSGName = "TSL"
        ElseIf CC_IsPictureSlider(oWindow) Then
            strSGName = "VPSL"
        ElseIf CC_IsFrenchCasement(oWindow) Or CC_IsInswingFrenchCasement(oWindow) Then
            strSGName = "FC"
        End If
        'If SLDDOOR4 and unit type equals component part kit and the whole part is stile filler or interlock -> set SubGroupID to SLDDOOR4SASHA
        If (strSGName = "SLDDOOR4" And strUnitType = "Component Part Kit") Then
            If (strWholePartVariable = "Active Meeting Stile Filler" Or strWholePartVariable = "Interlock" Or strWholePartVariable = "Interlock Cover") Then
                strSGName = "SLDDOOR4SASHA"
            ElseIf (strWholePartVariable = "Sash Weatherstrip") Then
                strSGName = "SLDDOOR4SASH"
            End If
        End If

        ' Adds SASH for PDL kits on two- to four-panel sliding doors and on any MULTI name except
        ' "MULTI1"; the substring test also admits "MULTI10" and "MULTI0", but "SLDDOOR1" is not
        ' included.
        If (strSGName = "SLDDOOR4" Or strSGName = "SLDDOOR2" Or strSGName = "SLDDOOR3" Or ((strSGName.Contains("MULTI")) And strSGName <> "MULTI1")) Then
            If boolIsComponentPartsPDLKit Then
                strSGName &= "SASH"
            End If
        End If

        ' BEAD is added only to the exact names listed, so "SLDDOOR2" and a name already ending in
        ' SASH, such as "MULTI3SASH", get no BEAD suffix.
        If boolIsComponentPartsGlazingBead Then
            Select Case strSGName
                Case "DH", "SL", "SL-R", "TSL", "FC", "DOOR1", "DOOR2", "DOOR3", "DOOR4", _
                "MULTI1", "MULTI2", "MULTI3", "MULTI4", "MULTI5", "MULTI6", "MULTI7", _
                "MULTI8", "MULTI9", "MULTI10", "MULTI11", "MULTI12", "MULTI13", "MULTI14", "MULTI15", "MULTI16"
                    strSGName &= "BEAD"
            End Select
        End If

        ' Folding units add SASH for hardware, or for any weatherstrip other than frame
        ' weatherstrip, on top of whatever suffixes the name already has.
        If CC_IsFoldingDoorOrWindow(oWindow) AndAlso (boolIsComponentPartsHardware Or (boolIsComponentPartsWeatherstrip And strWholePartVariable <> "Frame Weatherstrip")) Then
            strSGName &= "SASH"
        End If
        ' This last check replaces every name built above, so stand-alone configured hardware,
        ' stand-alone wood parts and other parts always report "CONFIG/COMPONENTS".
        If boolIsStandAloneConfiguredHardwareParts Or boolIsStandAloneComponentPartsWoodPart Or boolIsOtherPart Then
            strSGName = "CONFIG/COMPONENTS"
        End If

        Return strSGName
    End Function
#End Region


End Class
