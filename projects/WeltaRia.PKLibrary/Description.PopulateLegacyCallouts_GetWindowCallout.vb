' Turns one configured window or door unit into its legacy price-sheet callout text. Control runs
' in a fixed order. Backend answers and flags are read from the unit, its parent windowset and its
' parent wrapping. The call width and height texts are read and trimmed for hung bays, which
' settles bLiteBar, and the windowset shape and Drop dimension give bIsTCQ and bIsStandardDrop.
' Bay and corner tree names are then renamed, and one large Select on the tree name picks a base
' code per series and appends codes from PK_LookupAttribute table "281". All state is local, so
' each call starts fresh.
Imports WeltaRia

Partial Public Class Description
    Inherits NonCS_Description

    ''' <summary>
    ''' Builds the price-sheet callout for one unit. It works from the product tree name, series,
    ''' vinyl and AllStat flags, shape and the nominal call sizes. "Parts" returns early. Any case
    ''' that leaves the code empty or "n/a" returns "Callout Not Found".
    ''' </summary>
    Private Function PopulateLegacyCallouts_GetWindowCallout(ByVal window As AWindow) As String
        'returns the legacy callout based on the window
        Dim fltNumPanels As Single
        ' Dimension objects taken from window.Dimensions by name. The call width and height are
        ' read for their answers' display names, which become strWidth and strHeight and feed
        ' every size lookup. The drop is read only to decide bIsStandardDrop, which a few octagon
        ' codes need.
        Dim dimCallWidth As Dimension, dimCallHeight As Dimension, dimDrop As Dimension
        'values of these strings come back from the backend, which uses the backend-formatted values &
        'are more reliable than using dimension text. These are the backend values (for the callout choice factor) 
        'LL numbers are quirky.
        Dim strWidth As String, strHeight As String
        ' strMilenixProductLine holds window.Subline and splits Ultra and Heritage hung units into
        ' Magnum, Majesta, Old World Classic and plain codes. strFrameType and strMaterial hold
        ' backend answers that are compared either exactly or with Contains, so a change in
        ' backend wording changes which branch wins without any error.
        Dim strMilenixProductLine As String, strStyle As String, strFrameType As String, strMaterial As String
        ' Each of these gates one decision below. Hinging "SDLT" picks the Latitude door codes, a
        ' unit type of "Oversized" picks the RT and TR codes when there are no lite bars, and a
        ' center picture of "Yes" turns a bay's top section into a picture or studio unit.
        Dim strHinging As String, strUnitType As String, strPanelThickness As String, strCenterPicture As String
        Dim oParentWrapping As AVSAWrapping, strDoorSill As String
        ' These flags are set once from the shared helpers before any case runs, and the cases
        ' only read them. bIsAllStat and bIsForgent2_0 choose the AR codes and the MNC-prefixed
        ' Forgent codes. bIsCornerSection chooses the corner forms.
        Dim bIsForgent, bIsCornerSection, bIsAllStat, bIsForgent2_0 As Boolean
        ' strCalloutBase collects the result: each case writes a base code and may then append
        ' size codes and suffixes to the same string. The series and tree name are matched as
        ' whole text, so a name with no Case leaves the base empty and ends in the not-found text.
        Dim strCalloutSeries As String, strCalloutBase As String, strProductTreeName As String, strFillValue As String
        ' Holds the width part used only by the KU, KW and KC bases in the picture and transom
        ' cases. It is kept apart from strCalloutBase until it has been matched, because its value
        ' picks both the height key and the suffix that follow it.
        Dim strCalloutPart As String
        ' strOperation is compared exactly with "Inswing" and "Outswing". The answer decides the
        ' AllStat and VistaLuxe door codes, the door transom codes and whether the wood door codes
        ' get the "TRD" suffix.
        Dim strOperation As String, strRemodel As String, strNewOperation As String
        ' bIsVinyl splits most cases into a vinyl branch, which uses the Latitude, Windquest,
        ' Forgent and Teutonic series, and a wood branch, which uses Ultra, Heritage, Classic and
        ' VistaLuxe. A series named in the other branch matches no Case there and ends as "Callout
        ' Not Found".
        Dim bIsVinyl As Boolean, bIsRadiusHead As Boolean, bIsCasementAwningPicture As Boolean
        Dim bLiteBar As Boolean, bIsCornerPicture As Boolean
        Dim bIsOversize As Boolean, bIsVivante As Boolean
        'Set up flags
        bIsVinyl = CSSharedFunctions.CC_IsVinyl(window)
        bIsVivante = CSSharedFunctions.CC_IsVivante(window)
        ' Read once and reused in the double hung, double-hung studio sash set, double-hung direct
        ' set, sliding window, triple slider and entrance door cases. There it chooses the
        ' MNC-prefixed Forgent codes over the plain M codes, or the "F" entrance door variant.
        bIsForgent2_0 = CSSharedFunctions.CC_IsForgent2_0(window)
        ' The product tree name drives the main Select below. It may be renamed first for bay
        ' sections and corner units.
        strProductTreeName = CustomString("ReturnProductTreeName", , window)
        ' Series names are matched exactly. A series with no case leaves the base empty.
        strCalloutSeries = window.SeriesName
        ' Parts skip everything below. The tree name comes back upper-cased with spaces removed,
        ' e.g. "Hardware Kit" becomes "HARDWAREKIT". The not-found fallback at the end never
        ' applies to this path.
        If strCalloutSeries = "Parts" Then Return Replace(strProductTreeName.ToUpper, " ", "")
        bIsRadiusHead = CSSharedFunctions.CC_IsRadiusHead(window)
        ' Unit type is compared with "Oversized" below to pick the URT/UTR style codes.
        strUnitType = GetQuestionCurrentBackEndValue(window, "Unit", "Unit Type")
        strPanelThickness = GetQuestionCurrentBackEndValue(window, "Unit", "Panel Thickness")
        ' Center picture "Yes" turns a bay's top transom section into a picture or studio unit.
        strCenterPicture = GetQuestionCurrentBackEndValue(window, "Unit", "Center Picture")
        ' The nominal size read here is reset to empty before the call dimensions are read.
        strWidth = GetQuestionCurrentBackEndValue(window, "Unit", "Nominal Size", False)
        ' AllStat units get the AR codes: ARCS, ARA, ARFC, ARCSP, ARCST, ARI, ARX, the AR door
        ' transoms, ARMS and ARDS. Wherever a case also tests bIsVinyl, AllStat is tested first,
        ' so an AllStat unit never reaches the vinyl series codes.
        bIsAllStat = CSSharedFunctions.CC_IsAllStat(window)
        bIsForgent = CSSharedFunctions.CC_IsForgent2_0(window)
        ' Chooses corner forms such as URT, WRT, CRT and VLRT over UTR, WTR, CTR and VLTR. In wood
        ' exterior doors, commercial doors and multi-slide doors it also puts "CORNER" in place of
        ' the size codes.
        bIsCornerSection = CSSharedFunctions.CC_IsCornerSection(window)
        ' The double hung, double- and single-hung studio, single-hung transom and sash kit cases
        ' match this value exactly. The combined studio and the double/single hung transom use
        ' Contains. A value that only includes "Magnum" therefore lands on Magnum codes in some
        ' cases and on plain codes in others.
        strMilenixProductLine = window.Subline 'you think this is pdt line, but it is not!
        ' Holds a configuration label that starts with a space and is wrapped in parentheses. The
        ' door cases compare it with whole literals such as " (Garden-Aire)" and " (Viewport)", so
        ' the leading space is part of every match.
        Dim strSash_P_R_Options As String
        strSash_P_R_Options = ""
        ' Only remodeling and modular configurations set a suffix here. Every other configuration
        ' leaves it empty.
        Select Case window.ProductConfiguration
            Case ProductConfigurations.Renovation_and_Remodeling
                strSash_P_R_Options = " (Remod)"
            Case ProductConfigurations.New_Construction_Modular
                strSash_P_R_Options = " (Modular)"
        End Select
        strOperation = GetQuestionCurrentBackEndValue(window, "Unit", "Operation")
        ' Frame type is matched by Contains for "Narrow" and "3 1/4"", and exactly for "Sash Set"
        ' and "Direct Set".
        strFrameType = GetQuestionCurrentBackEndValue(window, "Unit", "Frame Type")
        ' Sash material picks the fiberglass and steel door codes. The steel test uses Contains
        ' and is case-sensitive.
        strMaterial = GetQuestionCurrentBackEndValue(window, "Unit", "Sash Material")
        ' Hinging matters only for Latitude exterior doors. There "SDLT" is tested before the
        ' French-hinged flag, so an SDLT unit gets the VHDF codes even if it is also French
        ' hinged.
        strHinging = GetQuestionCurrentBackEndValue(window, "Unit", "Hinging")
        ' Unlike the other answers, the door sill is read from window.ParentWrapping under the
        ' "Casing-Jambs-Trim" group, not from the unit's own "Unit" group.
        strDoorSill = GetQuestionCurrentBackEndValue(window.ParentWrapping, "Casing-Jambs-Trim", "Door Sill")
        'fltNumPanels: update if has layout Q's 
        If Not window.ParentWindowset Is Nothing Then
            If Not window.ParentWindowset.LayoutQuestions("Number of Panels Wide") Is Nothing Then
                ' The question is looked up by name twice: once to test for Nothing and once to
                ' read CurrentFloatValue. A fractional count would match none of the exact panel
                ' tests below.
                fltNumPanels = window.ParentWindowset.LayoutQuestions("Number of Panels Wide").CurrentFloatValue
            End If
        End If
        ' bLiteBar starts True and is cleared only by the size check after the dimensions are
        ' read. It decides between standard codes with size parts and the CUST or bare codes.
        bLiteBar = True
        'Get the dimensions
        dimCallWidth = window.Dimensions.Item("Call Width")
        dimCallHeight = window.Dimensions.Item("Call Height")
        ' Both sizes start empty, so a missing, hidden or unanswered call dimension leaves them
        ' empty. That in turn turns bLiteBar off.
        strWidth = ""
        ' Clearing both here discards the nominal size read earlier into strWidth. So only call
        ' dimension text can ever become a size code, and any unit without usable call dimensions
        ' loses its lite bars.
        strHeight = ""
        ' AndAlso short-circuits, so CurrentAnswer is read only after the dimension is known to
        ' exist. Both dimensions must also be visible for their display names to be used.
        If Not dimCallWidth Is Nothing AndAlso Not dimCallHeight Is Nothing AndAlso Not dimCallWidth.CurrentAnswer Is Nothing AndAlso _
            Not dimCallHeight.CurrentAnswer Is Nothing AndAlso dimCallWidth.Visible AndAlso dimCallHeight.Visible Then
            ' The display name is used as it stands. Later tests look inside it for "Custom",
            ' "Remod", "Modular" and "Half Round", so those markers must survive in this text for
            ' the remod, modular and CUST rules to work.
            strWidth = dimCallWidth.CurrentAnswer.DisplayName
            ' Width and height come from the same checked pair. If only one dimension has a
            ' visible answer, the whole block is skipped and both stay empty.
            strHeight = dimCallHeight.CurrentAnswer.DisplayName
            'If it is an SH or DH do not return the second number for  for DH or SH Bays, unless it has a 2-part center picture
            If Not bIsVinyl And (CSSharedFunctions.CC_IsDoubleHungBay(window) Or _
                CSSharedFunctions.CC_IsSingleHungBay(window)) Then
                ' A height containing " / " has two parts. Only a non-vinyl double- or single-hung
                ' bay with a center picture is trimmed. The top transom section keeps the last
                ' part, any other section keeps the leading characters, and a one-part height is
                ' left whole.
                If GetQuestionCurrentBackEndValue(window, "Unit", "Center Picture") = "Yes" And strHeight.Contains(" / ") Then
                    If window.WindowLocation = StandardWindowLocations.Top_Transom Then
                        ' A custom second height becomes just "Custom", which turns bLiteBar off
                        ' below.
                        If strHeight.EndsWith("Custom") Then
                            strHeight = "Custom"
                        Else
                            ' The last four characters, less any leading space, give the second
                            ' height, e.g. a text ending " 2-0" yields "2-0". Right returns the
                            ' whole text if it is shorter than four.
                            strHeight = LTrim(Microsoft.VisualBasic.Right(strHeight, 4))
                        End If
                    Else
                        ' The first five characters are kept when "24/36" appears, which covers
                        ' that value at the start of the text. Otherwise only the first two
                        ' characters are kept.
                        If strHeight.Contains("24/36") Then
                            strHeight = Microsoft.VisualBasic.Left(strHeight, 5)
                        Else
                            strHeight = Microsoft.VisualBasic.Left(strHeight, 2)
                        End If

                    End If
                End If
            End If

        End If
        ' Any empty, custom or half-round size clears bLiteBar, so only standard sizes ever reach
        ' the size lookups. The Or operators here evaluate every test.
        If strWidth = "" Or strHeight = "" Or strWidth.Contains("Custom") Or strHeight.Contains("Custom") _
                    Or strHeight.Contains("Half Round") Then bLiteBar = False
        'For non-bay products, overwrite the product tree name with style or glass position, if necessary
        'because of custom shape
        Dim eWinType As WindowTypes
        Dim bIsTCQ As Boolean, bIsStandardDrop As Boolean
        ' eWinType is the unit's own shape, and every case compares it with WindowTypes members. A
        ' shape that a case does not list falls to that case's Else branch, which is usually a
        ' CUST or VGCUST code or the corner or non-corner transom fallback.
        eWinType = window.Shape
        ' A WindowTypes value converted to Boolean is True for any non-zero shape. When a parent
        ' windowset exists, its Shape replaces this value, so a unit's own shape only decides the
        ' flag for units without a windowset.
        bIsTCQ = eWinType
        ' bIsCornerPicture starts False and is set only below, from the number of windows in the
        ' parent windowset.
        bIsCornerPicture = False
        If Not window.ParentWindowset Is Nothing Then
            ' This uses the windowset's shape, not the unit's, so every unit in one windowset gets
            ' the same bIsTCQ. Many octagon, radius and trapezoid codes below need this flag.
            bIsTCQ = window.ParentWindowset.Shape
            ' The Windows collection is cast to ArrayList to read Count. A windowset that holds
            ' exactly one window sets bIsCornerPicture.
            If CType(window.ParentWindowset.Windows, ArrayList).Count = 1 Then bIsCornerPicture = True
        End If
        ' Cleared first, so a missing, hidden or unanswered Drop dimension counts as no standard
        ' drop. That sends those octagon units to their CUST codes instead of the standard octagon
        ' codes.
        bIsStandardDrop = False
        ' A standard drop needs the Drop dimension to exist, be visible and have an answer whose
        ' backend name contains "Standard". The test is case-sensitive. Some octagon codes below
        ' need this flag.
        dimDrop = window.Dimensions.Item("Drop")
        ' The outer Nothing check guards the Visible read. Inside, AndAlso stops before
        ' CurrentAnswer is used when it is Nothing, so the backend name is read only from a real
        ' answer.
        If Not dimDrop Is Nothing Then
            If dimDrop.Visible AndAlso Not dimDrop.CurrentAnswer Is Nothing AndAlso CStr(dimDrop.CurrentAnswer.BackendName).Contains("Standard") Then bIsStandardDrop = True
        End If
        'Start figuring out the callout.
        Dim bIsCenterPicture As Boolean
        'Deal with the center picture options in a single structural bay
        If strProductTreeName = "Casement Bay" Or strProductTreeName = "Double Hung Bay" _
            Or strProductTreeName = "Single Hung Bay" Then
            ' Reset on every call. It can become True only for these bay names, and only for the
            ' top transom section when the center picture answer is "Yes".
            bIsCenterPicture = False
            If strCenterPicture = "Yes" Then
                ' Only the top transom section counts as the picture.
                If window.WindowLocation = StandardWindowLocations.Top_Transom Then bIsCenterPicture = True
            End If
            ' The rename decides which case of the main Select prices the section. A
            ' center-picture top section goes to a picture or studio case. Other bay sections drop
            ' "Bay" and reuse the plain operating-unit cases.
            If bIsCenterPicture Then
                Select Case strProductTreeName
                    Case "Casement Bay"
                        'no Casement Bay box on price sheet, so look at cas/awng.
                        strProductTreeName = "Casement/Awning Picture"
                    Case Else
                        ' Vinyl bays keep separate double- and single-hung studio names. Non-vinyl
                        ' bays share one "Double/Single Hung Studio" entry.
                        If bIsVinyl Then
                            Select Case strProductTreeName
                                Case "Double Hung Bay"
                                    strProductTreeName = "Double Hung Studio"
                                Case "Single Hung Bay"
                                    strProductTreeName = "Single Hung Studio"
                            End Select
                        Else
                            Select Case strProductTreeName
                                Case "Double Hung Bay", "Single Hung Bay"
                                    strProductTreeName = "Double/Single Hung Studio"
                            End Select
                        End If
                End Select
            Else 'not a picture 
                ' For example, a "Double Hung Bay" section that is not the picture becomes "Double
                ' Hung". It then takes the ordinary double-hung codes, using the height that was
                ' trimmed above.
                Select Case strProductTreeName
                    Case "Casement Bay"
                        strProductTreeName = "Casement"
                    Case "Double Hung Bay"
                        strProductTreeName = "Double Hung"
                    Case "Single Hung Bay"
                        strProductTreeName = "Single Hung"
                End Select
            End If
        End If
        ' Corner units that pass the transom test are priced as transoms. Any other
        ' "Casement/Awning Corner Units" value has no case below and ends as "Callout Not Found".
        If strProductTreeName = "Casement/Awning Corner Units" Then
            'Check if it is an oversized bay window cas/aw corner
            If CSSharedFunctions.CC_IsCasementAwningTransom(window) Then strProductTreeName = "Casement/Awning Transom"
        End If
        ' Starting empty lets many cases test strCalloutBase <> "" to see whether any series
        ' matched. It also lets the final check turn an unmatched case into the not-found text.
        strCalloutBase = ""
        ' Each case picks a base code for the series, then adds size parts from the "281" lookups
        ' only for standard lite-bar bases. CUST and other bare codes are returned without sizes.
        Select Case strProductTreeName
            ' Casement bay sections renamed above also arrive here. In the vinyl branch each
            ' series picks a lite-bar base or a CUST base. In the wood branch the K bases take the
            ' "CS" size keys.
            Case "Casement", "Casement Bow"
                ' AllStat is tested before vinyl, so an AllStat unit gets its AR code whatever its
                ' series.
                If bIsAllStat Then
                    ' ARCS is in neither size list below, so AllStat casements come back as the
                    ' bare base with no size codes.
                    strCalloutBase = "ARCS"
                ElseIf bIsVinyl Then
                    Select Case strCalloutSeries
                        Case "Latitude Series"
                            ' Rectangles give VC or VCCUST. An octagon gets VCOS only with lite
                            ' bars, bIsTCQ and a standard drop. Every other shape, or an octagon
                            ' missing one of those, gets VCOSCUST.
                            If eWinType = WindowTypes.Rectangle Then
                                If bLiteBar Then
                                    strCalloutBase = "VC"
                                Else
                                    strCalloutBase = "VCCUST"
                                End If
                            ElseIf eWinType = WindowTypes.Octagon And bLiteBar _
                                And bIsTCQ And bIsStandardDrop Then
                                strCalloutBase = "VCOS"
                            Else
                                strCalloutBase = "VCOSCUST"
                            End If
                        ' Windquest casements have no shape test, so every Windquest shape gets
                        ' VKC or VKCCUST.
                        Case "Windquest Series"
                            If bLiteBar Then
                                strCalloutBase = "VKC"
                            Else
                                strCalloutBase = "VKCCUST"
                            End If
                        Case "Forgent Series"
                            If bIsAllStat Then
                                If bLiteBar Then
                                    strCalloutBase = "MCPT"
                                Else
                                    strCalloutBase = "MCPTCUST"
                                End If
                            Else
                                If bLiteBar Then
                                    strCalloutBase = "MC"
                                Else
                                    strCalloutBase = "MCCUST"
                                End If
                            End If
                    End Select
                    ' Only the standard bases get width and height codes. Every CUST base is
                    ' returned as is.
                    If strCalloutBase = "VC" Or strCalloutBase = "VCOS" Or _
                    strCalloutBase = "VKC" Or strCalloutBase = "MC" Or strCalloutBase = "MCPT" Then
                        ' The width code is appended straight after the base and the height code
                        ' straight after that, with no separator added here. For example "VC"
                        ' becomes "VC", then the width code, then the height code.
                        strCalloutBase = strCalloutBase & PK_LookupAttribute(window, "281", "-", "-", strWidth)
                        strCalloutBase = strCalloutBase & PK_LookupAttribute(window, "281", "-", "-", strHeight)
                    End If
                Else
                    ' Wood casements without lite bars get the CS codes (UCS, WCS and CCS), which
                    ' take no size parts. VistaLuxe gets VLCS either way, so the size test below
                    ' checks bLiteBar itself for that base.
                    Select Case strCalloutSeries
                        Case "Ultra Series"
                            If bLiteBar Then
                                strCalloutBase = "KU"
                            Else
                                strCalloutBase = "UCS"
                            End If
                        Case "Heritage Series"
                            If bLiteBar Then
                                strCalloutBase = "KW"
                            Else
                                strCalloutBase = "WCS"
                            End If
                        Case "Classic Series"
                            If bLiteBar Then
                                strCalloutBase = "KC"
                            Else
                                strCalloutBase = "CCS"
                            End If
                        Case "VistaLuxe Collection"
                            strCalloutBase = "VLCS"
                    End Select
                    ' The K bases use the "CS" width and height keys, while VLCS uses the "-" keys
                    ' plus "-1". A different key returns a different code, so the pairing per base
                    ' matters.
                    If strCalloutBase = "KU" Or strCalloutBase = "KW" _
                                    Or strCalloutBase = "KC" Then
                        ' For example, a standard Ultra casement becomes "KU", then the
                        ' "CS"/"Width" code, then the "CS"/"Height" code, with no suffix.
                        strCalloutBase = strCalloutBase & PK_LookupAttribute(window, "281", "CS", "Width", strWidth)
                        strCalloutBase = strCalloutBase & PK_LookupAttribute(window, "281", "CS", "Height", strHeight)
                    ElseIf strCalloutBase = "VLCS" And bLiteBar Then
                        strCalloutBase = strCalloutBase & PK_LookupAttribute(window, "281", "-", "-", strWidth)
                        strCalloutBase = strCalloutBase & PK_LookupAttribute(window, "281", "-", "-", strHeight)
                        ' The suffix is a dash and a one. For example "VLCS" becomes "VLCS", the
                        ' width code, the height code, then "-1".
                        strCalloutBase = strCalloutBase & "-" & "1"
                    End If
                End If
            ' Awnings follow the casement layout: AllStat first, then the vinyl series, then the
            ' wood series. The size keys and suffixes differ from the casement ones.
            Case "Awnings"
                If bIsAllStat Then
                    ' ARA is in no size list, so AllStat awnings come back as the bare base.
                    strCalloutBase = "ARA"
                ElseIf bIsVinyl Then
                    Select Case strCalloutSeries
                        Case "Latitude Series"
                            If bLiteBar Then
                                strCalloutBase = "VA"
                            Else
                                strCalloutBase = "VACUST"
                            End If
                        Case "Windquest Series"
                            If bLiteBar Then
                                strCalloutBase = "VKA"
                            Else
                                strCalloutBase = "VKACUST"
                            End If
                        Case "Forgent Series"
                            If bIsAllStat Then
                                If bLiteBar Then
                                    strCalloutBase = "MCPT"
                                Else
                                    strCalloutBase = "MCPTCUST"
                                End If
                            Else
                                If bLiteBar Then
                                    strCalloutBase = "MA"
                                Else
                                    strCalloutBase = "MACUST"
                                End If
                            End If
                    End Select
                    ' Latitude and Windquest awnings end in "1" with no dash, e.g. "VA" plus width
                    ' and height codes plus "1". MA and MCPT take no suffix.
                    If strCalloutBase = "VA" Or strCalloutBase = "VKA" Then
                        strCalloutBase = strCalloutBase & PK_LookupAttribute(window, "281", "-", "-", strWidth)
                        strCalloutBase = strCalloutBase & PK_LookupAttribute(window, "281", "-", "-", strHeight)
                        strCalloutBase = strCalloutBase & "1"
                    ElseIf strCalloutBase = "MA" Or strCalloutBase = "MCPT" Then
                        ' MA and MCPT end right after the height code with no suffix, e.g. "MA",
                        ' then the width code, then the height code.
                        strCalloutBase = strCalloutBase & PK_LookupAttribute(window, "281", "-", "-", strWidth)
                        strCalloutBase = strCalloutBase & PK_LookupAttribute(window, "281", "-", "-", strHeight)
                    End If
                Else
                    ' Without lite bars the wood awning bases UAW, WAW and CAW come back bare.
                    ' With lite bars the K bases are the same text as the casement ones, and only
                    ' the keys and suffix below differ.
                    Select Case strCalloutSeries
                        Case "Ultra Series"
                            If bLiteBar Then
                                strCalloutBase = "KU"
                            Else
                                strCalloutBase = "UAW"
                            End If
                        Case "Heritage Series"
                            If bLiteBar Then
                                strCalloutBase = "KW"
                            Else
                                strCalloutBase = "WAW"
                            End If
                        Case "Classic Series"
                            If bLiteBar Then
                                strCalloutBase = "KC"
                            Else
                                strCalloutBase = "CAW"
                            End If
                        Case "VistaLuxe Collection"
                            ' VLA is set with or without lite bars. Only the lite-bar path below
                            ' adds the sizes and "-1", so without lite bars the unit comes back as
                            ' plain "VLA".
                            strCalloutBase = "VLA"
                    End Select
                    ' Wood K awnings use the "-" keys and end in "1". The K casements above use
                    ' the "CS" keys and no suffix, so the two branches are not interchangeable.
                    If strCalloutBase = "KU" Or strCalloutBase = "KW" _
                                   Or strCalloutBase = "KC" Then
                        strCalloutBase = strCalloutBase & PK_LookupAttribute(window, "281", "-", "-", strWidth)
                        strCalloutBase = strCalloutBase & PK_LookupAttribute(window, "281", "-", "-", strHeight)
                        strCalloutBase = strCalloutBase & "1"
                    ElseIf strCalloutBase = "VLA" And bLiteBar Then
                        strCalloutBase = strCalloutBase & PK_LookupAttribute(window, "281", "-", "-", strWidth)
                        strCalloutBase = strCalloutBase & PK_LookupAttribute(window, "281", "-", "-", strHeight)
                        strCalloutBase = strCalloutBase & "-" & "1"
                    End If
                End If
            ' A vinyl French casement leaves the base empty and ends as "Callout Not Found". The
            ' wood branch has no VistaLuxe code, so VistaLuxe French casements end the same way.
            Case "French Casement"
                If bIsAllStat Then
                    ' ARFC takes no size parts.
                    strCalloutBase = "ARFC"
                ElseIf bIsVinyl Then
                    'Do nothing for now
                Else
                    Select Case strCalloutSeries
                        Case "Ultra Series"
                            If bLiteBar Then
                                strCalloutBase = "UF"
                            Else
                                strCalloutBase = "UFC"
                            End If
                        Case "Heritage Series"
                            If bLiteBar Then
                                strCalloutBase = "FW"
                            Else
                                strCalloutBase = "WFC"
                            End If
                        Case "Classic Series"
                            If bLiteBar Then
                                strCalloutBase = "FC"
                            Else
                                strCalloutBase = "CFC"
                            End If
                    End Select
                    ' French casement K-style bases use the "CS" width and height keys. The UFC,
                    ' WFC and CFC codes are returned bare.
                    If strCalloutBase = "UF" Or strCalloutBase = "FW" _
                                   Or strCalloutBase = "FC" Then
                        ' For example "FW" becomes "FW", then the "CS"/"Width" code, then the
                        ' "CS"/"Height" code. UFC, WFC and CFC skip this block.
                        strCalloutBase = strCalloutBase & PK_LookupAttribute(window, "281", "CS", "Width", strWidth)
                        strCalloutBase = strCalloutBase & PK_LookupAttribute(window, "281", "CS", "Height", strHeight)
                    End If
                End If
            ' Besides units named this way, casement bay top sections with a center picture are
            ' renamed into this case above.
            Case "Casement/Awning Picture"
                If bIsAllStat Then
                    ' ARCSP takes no size parts.
                    strCalloutBase = "ARCSP"
                ElseIf bIsVinyl Then
                    Select Case strCalloutSeries
                        Case "Latitude Series"
                            If eWinType = WindowTypes.Rectangle Then
                                If bLiteBar Then
                                    ' With lite bars, VAS is used when the height is "2-0" or
                                    ' "2-6", or the width is one of the five listed sizes. Any
                                    ' other standard size gives VCS.
                                    If strHeight = "2-0" Or strHeight = "2-6" Or strWidth = "2-0" Or strWidth = "2-6" _
                                        Or strWidth = "3-6" Or strWidth = "4-6" Or strWidth = "5-6" Then
                                        strCalloutBase = "VAS"
                                    Else
                                        strCalloutBase = "VCS"
                                    End If
                                Else
                                    strCalloutBase = "VCSCUST"
                                End If
                            Else
                                ' Any non-rectangular Latitude picture gets the generic
                                ' "VGCUST-CS" code, with no size parts.
                                strCalloutBase = "VGCUST-CS"
                            End If
                        ' Windquest octagons split three ways. With lite bars, bIsTCQ and a
                        ' standard drop they get VKSSS. With bIsTCQ but missing lite bars or the
                        ' drop they get VKSSSCUST. Without bIsTCQ they get VKGCUST, like any other
                        ' shape.
                        Case "Windquest Series"
                            If eWinType = WindowTypes.Rectangle Then
                                If bLiteBar Then
                                    strCalloutBase = "VKS"
                                Else
                                    strCalloutBase = "VKSCUST"
                                End If
                            ElseIf eWinType = WindowTypes.Octagon And bLiteBar _
                                    And bIsTCQ And bIsStandardDrop Then
                                strCalloutBase = "VKSSS"
                            ElseIf eWinType = WindowTypes.Octagon And bIsTCQ Then
                                strCalloutBase = "VKSSSCUST"
                            Else
                                strCalloutBase = "VKGCUST"
                            End If
                            'Handle Narrow tag
                            If strFrameType.Contains("Narrow") And strCalloutBase.EndsWith("CUST") Then
                                ' Replace swaps every "CUST" in the text, e.g. "VKSCUST" becomes
                                ' "VKSNCUST". A base without CUST gets "N" on the end instead,
                                ' e.g. "VKS" becomes "VKSN", which the list below accepts so the
                                ' unit still gets sizes.
                                strCalloutBase = Replace(strCalloutBase, "CUST", "NCUST")
                            ElseIf strFrameType.Contains("Narrow") Then
                                strCalloutBase = strCalloutBase & "N"
                            End If
                    End Select
                    ' Only these exact texts get width and height codes. The CUST, NCUST and
                    ' VGCUST codes come back bare.
                    If strCalloutBase = "VAS" Or strCalloutBase = "VCS" Or strCalloutBase = "VCSS" _
                        Or strCalloutBase = "VKS" Or strCalloutBase = "VKSSS" Or strCalloutBase = "VKSN" Or strCalloutBase = "VKSSSN" Then
                        strCalloutBase = strCalloutBase & PK_LookupAttribute(window, "281", "-", "-", strWidth)
                        strCalloutBase = strCalloutBase & PK_LookupAttribute(window, "281", "-", "-", strHeight)
                    End If
                Else
                    ' Wood pictures take the K base with lite bars. Without them an "Oversized"
                    ' unit gets the corner or non-corner transom code and any other unit gets the
                    ' CSP code. None of those three is given sizes.
                    Select Case strCalloutSeries
                        Case "Ultra Series"
                            If bLiteBar Then
                                strCalloutBase = "KU"
                            ElseIf strUnitType = "Oversized" Then
                                If bIsCornerSection Then
                                    strCalloutBase = "URT"
                                Else
                                    strCalloutBase = "UTR"
                                End If
                            Else
                                strCalloutBase = "UCSP"
                            End If
                        Case "Heritage Series"
                            If bLiteBar Then
                                strCalloutBase = "KW"
                            ElseIf strUnitType = "Oversized" Then
                                If bIsCornerSection Then
                                    strCalloutBase = "WRT"
                                Else
                                    strCalloutBase = "WTR"
                                End If
                            Else
                                strCalloutBase = "WCSP"
                            End If
                        Case "Classic Series"
                            If bLiteBar Then
                                strCalloutBase = "KC"
                            ElseIf strUnitType = "Oversized" Then
                                If bIsCornerSection Then
                                    strCalloutBase = "CRT"
                                Else
                                    strCalloutBase = "CTR"
                                End If
                            Else
                                strCalloutBase = "CCSP"
                            End If
                    End Select
                    'Ok, if it is KU, KW, or KC, put in the width Attribute differently
                    If strCalloutBase = "KU" Or strCalloutBase = "KW" Or strCalloutBase = "KC" Then
                        ' For the K bases the width part is a lookup result, not a plain size
                        ' code. Its value then decides how the height is added and which suffix
                        ' follows. Examples: part "28" gives "KU28", the "-" height code and "1".
                        ' Part "46" gives "KW46", the "-" height code and "P". Part "S1" gives
                        ' "KCS1" and the "CS" height code with no suffix. Any other part gives the
                        ' "CS" height code and "P".
                        strCalloutPart = PK_LookupAttribute(window, "281", "AWP-AWT", "Width", strWidth)
                        'See notes on the callout choice factor for explanation of the next few lines
                        If strHeight = "1-4" Or strHeight = "1-8" Then strCalloutPart = PK_LookupAttribute(window, "281", "CSP-CST", "Width", strWidth)
                        ' Parts are matched as exact text. Any part not listed, including an empty
                        ' lookup result, falls to Case Else and gets the "CS" height code and "P".
                        Select Case strCalloutPart
                            Case "26", "28", "30", "36"
                                strCalloutBase = strCalloutBase & strCalloutPart
                                strCalloutBase = strCalloutBase & PK_LookupAttribute(window, "281", "-", "-", strHeight)
                                strCalloutBase = strCalloutBase & "1"
                            Case "46"
                                strCalloutBase = strCalloutBase & strCalloutPart
                                strCalloutBase = strCalloutBase & PK_LookupAttribute(window, "281", "-", "-", strHeight)
                                strCalloutBase = strCalloutBase & "P"
                            Case "S1", "N1", "W1", "L1", "X1", "C1", "E1"
                                strCalloutBase = strCalloutBase & strCalloutPart
                                strCalloutBase = strCalloutBase & PK_LookupAttribute(window, "281", "CS", "Height", strHeight)
                            Case Else 'all other codes end in P
                                strCalloutBase = strCalloutBase & strCalloutPart
                                strCalloutBase = strCalloutBase & PK_LookupAttribute(window, "281", "CS", "Height", strHeight)
                                strCalloutBase = strCalloutBase & "P"
                        End Select
                    End If
                End If
            ' Casement/awning corner units that pass the transom test are renamed into this case
            ' above.
            Case "Casement/Awning Transom"
                If bIsAllStat Then
                    ' ARCST takes no size parts.
                    strCalloutBase = "ARCST"
                ElseIf bIsVinyl Then
                    Select Case strCalloutSeries
                        Case "Latitude Series"
                            ' Rectangles choose between VCT and VCTCUST. Radius-top, trapezoid and
                            ' octagon codes need both lite bars and bIsTCQ. Anything else becomes
                            ' "VGCUST-CS".
                            If eWinType = WindowTypes.Rectangle Then
                                If bLiteBar Then
                                    strCalloutBase = "VCT"
                                Else
                                    strCalloutBase = "VCTCUST"
                                End If
                            ElseIf eWinType = WindowTypes.Rectangle_Radius_Top And bLiteBar And bIsTCQ Then
                                strCalloutBase = "VCR"
                            ElseIf eWinType = WindowTypes.Trapezoid And bLiteBar And bIsTCQ Then
                                strCalloutBase = "VCQ"
                            ElseIf eWinType = WindowTypes.Octagon And bLiteBar And bIsTCQ Then
                                strCalloutBase = "VCSG"
                            Else
                                strCalloutBase = "VGCUST-CS"
                            End If
                        Case "Windquest Series"
                            ' Unlike Latitude, Windquest has a cut-corner octagon code, VKGOCT,
                            ' that needs lite bars but not bIsTCQ.
                            If eWinType = WindowTypes.Rectangle Then
                                If bLiteBar Then
                                    strCalloutBase = "VKT"
                                Else
                                    strCalloutBase = "VKTCUST"
                                End If
                            ElseIf eWinType = WindowTypes.Octagon_Cut_Corners And bLiteBar Then
                                strCalloutBase = "VKGOCT"
                            ElseIf eWinType = WindowTypes.Rectangle_Radius_Top And bLiteBar And bIsTCQ Then
                                strCalloutBase = "VKR"
                            ElseIf eWinType = WindowTypes.Trapezoid And bLiteBar And bIsTCQ Then
                                strCalloutBase = "VKQ"
                            ElseIf eWinType = WindowTypes.Octagon And bLiteBar And bIsTCQ Then
                                strCalloutBase = "VKSG"
                            Else
                                strCalloutBase = "VKGCUST"
                            End If
                            'Handle Narrow tag
                            If strFrameType.Contains("Narrow") And strCalloutBase.EndsWith("CUST") Then
                                strCalloutBase = Replace(strCalloutBase, "CUST", "NCUST")
                            ElseIf strFrameType.Contains("Narrow") Then
                                strCalloutBase = strCalloutBase & "N"
                            End If
                    End Select
                    ' The N forms are listed so that narrow-frame Windquest transoms still get
                    ' sizes. The CUST, NCUST and VGCUST-CS codes come back bare.
                    If strCalloutBase = "VCT" Or strCalloutBase = "VCR" Or strCalloutBase = "VCQ" _
                       Or strCalloutBase = "VCSG" Or strCalloutBase = "VKT" Or strCalloutBase = "VKGOCT" _
                       Or strCalloutBase = "VKR" Or strCalloutBase = "VKQ" Or strCalloutBase = "VKSG" _
                       Or strCalloutBase = "VKTN" Or strCalloutBase = "VKGOCTN" Or strCalloutBase = "VKRN" _
                       Or strCalloutBase = "VKQN" Or strCalloutBase = "VKSGN" Then
                        ' The width lookup uses the same "-" keys for every shape listed here.
                        strCalloutBase = strCalloutBase & PK_LookupAttribute(window, "281", "-", "-", strWidth)
                        ' Only rectangles get a height code. Shaped transoms are priced by width
                        ' alone.
                        If eWinType = WindowTypes.Rectangle Then strCalloutBase = strCalloutBase & PK_LookupAttribute(window, "281", "-", "-", strHeight)
                    End If
                Else
                    Select Case strCalloutSeries
                        Case "Ultra Series"
                            ' Inside the parentheses And binds before Or: the shape test is
                            ' "rectangle, or octagon with bIsTCQ". A "Sash Set" frame is then
                            ' required for either shape.
                            If (eWinType = WindowTypes.Rectangle Or eWinType = WindowTypes.Octagon And bIsTCQ) _
                                And strFrameType = "Sash Set" Then
                                If bLiteBar Then
                                    strCalloutBase = "KU"
                                ElseIf strUnitType = "Oversized" Then
                                    If bIsCornerSection Then
                                        strCalloutBase = "URT"
                                    Else
                                        strCalloutBase = "UTR"
                                    End If
                                Else
                                    strCalloutBase = "UCSP"
                                End If
                            ElseIf eWinType = WindowTypes.Swing_Door_Orientation Then
                                If bLiteBar Then
                                    strCalloutBase = "UFC"
                                End If
                            ElseIf eWinType = WindowTypes.Circle Then
                                If bLiteBar Then
                                    strCalloutBase = "UOV"
                                End If
                            ElseIf eWinType = WindowTypes.Hexagon Then
                                If bLiteBar Then
                                    strCalloutBase = "UEHK"
                                End If
                            ElseIf eWinType = WindowTypes.Equal_Trapezoid Or eWinType = WindowTypes.Right_Trapezoid Then
                                If bLiteBar Then
                                    strCalloutBase = "URTK"
                                End If
                            ElseIf eWinType = WindowTypes.Right_Quarter_Round Or eWinType = WindowTypes.Left_Quarter_Round Then
                                If bLiteBar Then
                                    strCalloutBase = "URTQR"
                                End If
                            Else
                                ' Any shape not named above, or a rectangle or octagon that fails
                                ' the "Sash Set" test, gets URT or UTR with or without lite bars.
                                If bIsCornerSection Then
                                    strCalloutBase = "URT"
                                Else
                                    strCalloutBase = "UTR"
                                End If
                            End If
                        Case "Heritage Series"
                            If (eWinType = WindowTypes.Rectangle Or eWinType = WindowTypes.Octagon And bIsTCQ) _
                                And strFrameType = "Sash Set" Then
                                If bLiteBar Then
                                    strCalloutBase = "KW"
                                ElseIf strUnitType = "Oversized" Then
                                    If bIsCornerSection Then
                                        strCalloutBase = "WRT"
                                    Else
                                        strCalloutBase = "WTR"
                                    End If
                                Else
                                    strCalloutBase = "WCSP"
                                End If
                            ElseIf eWinType = WindowTypes.Swing_Door_Orientation Then
                                If bLiteBar Then
                                    strCalloutBase = "WFC"
                                End If
                            ElseIf eWinType = WindowTypes.Circle Then
                                If bLiteBar Then
                                    strCalloutBase = "WOV"
                                End If
                            ElseIf eWinType = WindowTypes.Hexagon Then
                                If bLiteBar Then
                                    strCalloutBase = "WEHK"
                                End If
                            ElseIf eWinType = WindowTypes.Equal_Trapezoid Or eWinType = WindowTypes.Right_Trapezoid Then
                                If bLiteBar Then
                                    strCalloutBase = "WRTK"
                                End If
                            ElseIf eWinType = WindowTypes.Right_Quarter_Round Or eWinType = WindowTypes.Left_Quarter_Round Then
                                If bLiteBar Then
                                    strCalloutBase = "WRTQR"
                                End If
                            Else
                                If bIsCornerSection Then
                                    strCalloutBase = "WRT"
                                Else
                                    strCalloutBase = "WTR"
                                End If
                            End If
                        Case "Classic Series"
                            If (eWinType = WindowTypes.Rectangle Or eWinType = WindowTypes.Octagon And bIsTCQ) _
                                And strFrameType = "Sash Set" Then
                                If bLiteBar Then
                                    strCalloutBase = "KC"
                                ElseIf strUnitType = "Oversized" Then
                                    If bIsCornerSection Then
                                        strCalloutBase = "CRT"
                                    Else
                                        strCalloutBase = "CTR"
                                    End If
                                Else
                                    strCalloutBase = "CCSP"
                                End If
                            ElseIf eWinType = WindowTypes.Swing_Door_Orientation Then
                                If bLiteBar Then
                                    strCalloutBase = "CFC"
                                End If
                            ElseIf eWinType = WindowTypes.Circle Then
                                If bLiteBar Then
                                    strCalloutBase = "COV"
                                End If
                            ElseIf eWinType = WindowTypes.Hexagon Then
                                If bLiteBar Then
                                    strCalloutBase = "CEHK"
                                End If
                            ElseIf eWinType = WindowTypes.Equal_Trapezoid Or eWinType = WindowTypes.Right_Trapezoid Then
                                If bLiteBar Then
                                    strCalloutBase = "CRTK"
                                End If
                            ElseIf eWinType = WindowTypes.Right_Quarter_Round Or eWinType = WindowTypes.Left_Quarter_Round Then
                                If bLiteBar Then
                                    strCalloutBase = "CRTQR"
                                End If
                            Else
                                If bIsCornerSection Then
                                    strCalloutBase = "CRT"
                                Else
                                    strCalloutBase = "CTR"
                                End If
                            End If
                    End Select
                    'Ok, if it is KU, KW, or KC, put in the width Attribute differently
                    If strCalloutBase = "KU" Or strCalloutBase = "KW" Or strCalloutBase = "KC" Then
                        ' Same width-part rule as for the picture unit. The "AWP-AWT" key is used
                        ' unless the height is "1-4" or "1-8", which switch to "CSP-CST". The part
                        ' then decides the height key and the "1", "P" or empty suffix.
                        strCalloutPart = PK_LookupAttribute(window, "281", "AWP-AWT", "Width", strWidth)
                        'See notes on the callout choice factor for explanation of the next few lines
                        If strHeight = "1-4" Or strHeight = "1-8" Then strCalloutPart = PK_LookupAttribute(window, "281", "CSP-CST", "Width", strWidth)
                        'LL Values of strCalloutPart are formatted weird, not like those for other products
                        Select Case strCalloutPart
                            Case "26", "28", "30", "36"
                                strCalloutBase = strCalloutBase & strCalloutPart
                                strCalloutBase = strCalloutBase & PK_LookupAttribute(window, "281", "-", "-", strHeight)
                                strCalloutBase = strCalloutBase & "1"
                            Case "46"
                                strCalloutBase = strCalloutBase & strCalloutPart
                                strCalloutBase = strCalloutBase & PK_LookupAttribute(window, "281", "-", "-", strHeight)
                                strCalloutBase = strCalloutBase & "P"
                            Case "S1", "N1", "W1", "L1", "X1", "C1", "E1"
                                strCalloutBase = strCalloutBase & strCalloutPart
                                strCalloutBase = strCalloutBase & PK_LookupAttribute(window, "281", "CS", "Height", strHeight)
                            Case Else 'all other codes end in P
                                strCalloutBase = strCalloutBase & strCalloutPart
                                strCalloutBase = strCalloutBase & PK_LookupAttribute(window, "281", "CS", "Height", strHeight)
                                strCalloutBase = strCalloutBase & "P"
                        End Select
                    ElseIf strCalloutBase <> "" And bLiteBar Then
                        ' Door-orientation and circle shapes use the "FC-OV" width key, and all
                        ' other shapes use "CST-AWT-Radius". No height is added for these shaped
                        ' codes.
                        If eWinType = WindowTypes.Swing_Door_Orientation Or eWinType = WindowTypes.Circle Then
                            ' FC-OV pairs with the codes from the door-orientation and circle
                            ' branches, such as UFC and UOV.
                            strCalloutBase = strCalloutBase & PK_LookupAttribute(window, "281", "FC-OV", "Width", strWidth)
                        Else
                            ' This key also serves the URT or UTR fallback when lite bars are on.
                            ' For example, a lite-bar shape not listed above becomes "UTR"
                            ' followed by its "CST-AWT-Radius" width code.
                            strCalloutBase = strCalloutBase & PK_LookupAttribute(window, "281", "CST-AWT-Radius", "Width", strWidth)
                        End If
                    End If
                End If
            ' Only Forgent vinyl units get a code here. Wood units and the other vinyl series end
            ' as "Callout Not Found".
            Case "Casement/Awning Picture Sash Set"
                'No longer part of Vinyl offerings
                If bIsVinyl Then
                    Select Case strCalloutSeries
                        Case "Forgent Series"
                            If bLiteBar Then
                                strCalloutBase = "MCPT"
                            Else
                                strCalloutBase = "MCPTCUST"
                            End If
                    End Select
                    ' For example "MCPT" becomes "MCPT", the width code, then the height code.
                    ' MCPTCUST stays bare.
                    If strCalloutBase = "MCPT" Then
                        strCalloutBase = strCalloutBase & PK_LookupAttribute(window, "281", "-", "-", strWidth)
                        strCalloutBase = strCalloutBase & PK_LookupAttribute(window, "281", "-", "-", strHeight)
                    End If
                End If
            ' Same pattern as the sash set, but a rectangle test first chooses between the MCST
            ' codes and the fixed MRGCUST.
            Case "Casement/Awning Direct Set"
                If bIsVinyl Then
                    Select Case strCalloutSeries
                        Case "Forgent Series"
                            ' Non-rectangular Forgent direct sets always get "MRGCUST", which
                            ' never takes size parts.
                            If eWinType = WindowTypes.Rectangle Then
                                If bLiteBar Then
                                    strCalloutBase = "MCST"
                                Else
                                    strCalloutBase = "MCSTCUST"
                                End If
                            Else
                                strCalloutBase = "MRGCUST"
                            End If
                    End Select
                    If strCalloutBase = "MCST" Then
                        strCalloutBase = strCalloutBase & PK_LookupAttribute(window, "281", "-", "-", strWidth)
                        strCalloutBase = strCalloutBase & PK_LookupAttribute(window, "281", "-", "-", strHeight)
                    End If
                End If
            ' The empty Then branch leaves the base empty, so vinyl units and any unit with bIsTCQ
            ' set end as "Callout Not Found". Only Ultra and Heritage have inswing codes.
            Case "Inswing Casement"
                'Not available in vinyl
                If bIsVinyl Or bIsTCQ Then
                Else
                    Select Case strCalloutSeries
                        Case "Ultra Series"
                            If bLiteBar Then
                                strCalloutBase = "KUI"
                            Else
                                strCalloutBase = "UICS"
                            End If
                        Case "Heritage Series"
                            If bLiteBar Then
                                strCalloutBase = "KWI"
                            Else
                                strCalloutBase = "WICS"
                            End If
                    End Select

                    ' For example "KUI" becomes "KUI", the "CS"/"Width" code, then the
                    ' "CS"/"Height" code. UICS and WICS stay bare.
                    If strCalloutBase = "KWI" Or strCalloutBase = "KUI" Then
                        strCalloutBase = strCalloutBase & PK_LookupAttribute(window, "281", "CS", "Width", strWidth)
                        strCalloutBase = strCalloutBase & PK_LookupAttribute(window, "281", "CS", "Height", strHeight)
                    End If
                End If
            ' Mirrors the inswing casement: vinyl or bIsTCQ gives no code, and only Ultra and
            ' Heritage have inswing French codes.
            Case "Inswing French Casement"
                'Not available vinyl, commercial, or swing door bay
                If bIsVinyl Or bIsTCQ Then
                Else
                    Select Case strCalloutSeries
                        Case "Ultra Series"
                            If bLiteBar Then
                                strCalloutBase = "FUI"
                            Else
                                strCalloutBase = "UIFC"
                            End If
                        Case "Heritage Series"
                            If bLiteBar Then
                                strCalloutBase = "FWI"
                            Else
                                strCalloutBase = "WIFC"
                            End If
                    End Select

                    ' FUI and FWI take the "CS" size keys. UIFC and WIFC come back bare.
                    If strCalloutBase = "FWI" Or strCalloutBase = "FUI" Then
                        strCalloutBase = strCalloutBase & PK_LookupAttribute(window, "281", "CS", "Width", strWidth)
                        strCalloutBase = strCalloutBase & PK_LookupAttribute(window, "281", "CS", "Height", strHeight)
                    End If
                End If
            ' Bay sections that are not the picture land here with their trimmed heights. The
            ' vinyl branch tells double hung from single hung by tree name or shape. The wood
            ' branch treats both the same.
            Case "Double Hung", "Single Hung"
                If bIsVinyl Then
                    Select Case strCalloutSeries
                        Case "Latitude Series"
                            ' For Latitude, "Double Hung" is decided by frame and configuration
                            ' alone. Single hung is decided by shape.
                            If strProductTreeName = "Double Hung" Then
                                ' A 3 1/4" frame or a Renovation and Remodeling configuration
                                ' selects the VRDH codes. The doubled quote in the literal is an
                                ' inch mark.
                                If strFrameType.Contains("3 1/4""") Or window.ProductConfiguration = ProductConfigurations.Renovation_and_Remodeling Then
                                    If bLiteBar Then
                                        strCalloutBase = "VRDH"
                                    Else
                                        strCalloutBase = "VRDHCUST"
                                    End If
                                Else
                                    If bLiteBar Then
                                        strCalloutBase = "VDH"
                                    Else
                                        strCalloutBase = "VDHCUST"
                                    End If

                                End If
                            ElseIf eWinType = WindowTypes.Rectangle Then
                                If bLiteBar Then
                                    strCalloutBase = "VSH"
                                Else
                                    strCalloutBase = "VSHCUST"
                                End If
                            ElseIf (eWinType = WindowTypes.Octagon And bLiteBar _
                                And bIsTCQ And bIsStandardDrop) And (strWidth = "1-6" Or strWidth = "2-0" Or strWidth = "2-6" Or strWidth = "3-0") Then
                                ' VSOS also needs the width to be exactly "1-6", "2-0", "2-6" or
                                ' "3-0". An octagon that meets every other test but has another
                                ' width gets VSOSCUST.
                                strCalloutBase = "VSOS"
                            Else
                                strCalloutBase = "VSOSCUST"
                            End If
                        ' Windquest double hungs ignore shape. Windquest single hungs use shape
                        ' like Latitude, but with no width list for VKSOS.
                        Case "Windquest Series"
                            If strProductTreeName = "Double Hung" Then
                                If bLiteBar Then
                                    strCalloutBase = "VKDH"
                                Else
                                    strCalloutBase = "VKDHCUST"
                                End If
                            ElseIf eWinType = WindowTypes.Rectangle Then
                                If bLiteBar Then
                                    strCalloutBase = "VKSH"
                                Else
                                    strCalloutBase = "VKSHCUST"
                                End If
                            ElseIf eWinType = WindowTypes.Octagon And bLiteBar And bIsTCQ And bIsStandardDrop Then
                                strCalloutBase = "VKSOS"
                            Else
                                strCalloutBase = "VKSOSCUST"
                            End If
                        ' Forgent does not test the tree name, so Forgent single hungs get the
                        ' same DH codes as double hungs.
                        Case "Forgent Series"
                            ' Forgent 2.0 uses the MNC prefix, and other Forgent units use the
                            ' plain M codes.
                            If bIsForgent2_0 Then
                                If bLiteBar Then
                                    strCalloutBase = "MNCDH"
                                Else
                                    strCalloutBase = "MNCDHCUST"
                                End If
                            Else
                                If bLiteBar Then
                                    strCalloutBase = "MDH"
                                Else
                                    strCalloutBase = "MDHCUST"
                                End If
                            End If
                    End Select
                    ' CUST codes are not in this list, so they come back bare.
                    If strCalloutBase = "VDH" Or strCalloutBase = "VRDH" Or strCalloutBase = "VKDH" _
                        Or strCalloutBase = "VSH" Or strCalloutBase = "VSOS" Or strCalloutBase = "VKSH" _
                        Or strCalloutBase = "VKSOS" Or strCalloutBase = "MDH" Or strCalloutBase = "MNCDH" Then
                        strCalloutBase = strCalloutBase & PK_LookupAttribute(window, "281", "-", "-", strWidth)
                        strCalloutBase = strCalloutBase & PK_LookupAttribute(window, "281", "-", "-", strHeight)
                    End If
                Else
                    ' Each wood series here sets a base whatever the lite bars. VistaLuxe has no
                    ' Case and ends as "Callout Not Found".
                    Select Case strCalloutSeries
                        Case "Ultra Series"
                            ' The product line is matched exactly here, so a line that only
                            ' contains "Magnum" falls to the default UDH. The studio and transom
                            ' cases below use Contains instead.
                            Select Case strMilenixProductLine
                                Case "Magnum"
                                    strCalloutBase = "UMDH"
                                Case "Majesta"
                                    strCalloutBase = "UMJDH"
                                Case Else
                                    strCalloutBase = "UDH"
                            End Select
                        Case "Heritage Series"
                            Select Case strMilenixProductLine
                                Case "Old World Classic"
                                    strCalloutBase = "OWDH"
                                Case "Magnum"
                                    strCalloutBase = "WMDH"
                                Case "Majesta"
                                    strCalloutBase = "WMJDH"
                                Case Else
                                    strCalloutBase = "WDH"
                            End Select
                        Case "Classic Series"
                            ' Classic ignores the product line.
                            strCalloutBase = "CDH"
                    End Select
                    ' All wood double-hung bases get sizes whenever bLiteBar is set. Without lite
                    ' bars the bare base is returned.
                    If bLiteBar Then
                        ' For example "UDH" becomes "UDH", the width code, the height code, and
                        ' then "-1" from the test below.
                        strCalloutBase = strCalloutBase & PK_LookupAttribute(window, "281", "-", "-", strWidth)
                        strCalloutBase = strCalloutBase & PK_LookupAttribute(window, "281", "-", "-", strHeight)
                        ' The prefix test runs after the sizes have been added. Only the plain
                        ' UDH, WDH and CDH bases get "-1". The Magnum and Majesta bases ("UMDH",
                        ' "WMJDH" and so on) do not start with these letters and get no suffix.
                        If strCalloutBase.StartsWith("UDH") Or strCalloutBase.StartsWith("WDH") Or strCalloutBase.StartsWith("CDH") Then strCalloutBase = strCalloutBase & "-1"
                    End If
                End If
            ' Vinyl units get no code here. Vinyl center-picture bays are renamed to the separate
            ' "Double Hung Studio" and "Single Hung Studio" cases instead.
            Case "Double/Single Hung Studio"
                If bIsVinyl Then
                Else
                    Select Case strCalloutSeries
                        Case "Ultra Series"
                            ' Contains is used, so any product line text holding "Magnum" or
                            ' "Majesta" selects that code.
                            If strMilenixProductLine.Contains("Magnum") Then
                                strCalloutBase = "UMDHS"
                            ElseIf strMilenixProductLine.Contains("Majesta") Then
                                strCalloutBase = "UMJDHS"
                            Else
                                strCalloutBase = "UDHS"
                            End If
                        Case "Heritage Series"
                            If strMilenixProductLine.Contains("Magnum") Then
                                strCalloutBase = "WMDHS"
                            ElseIf strMilenixProductLine.Contains("Majesta") Then
                                strCalloutBase = "WMJDHS"
                            Else
                                strCalloutBase = "WDHS"
                            End If
                        Case "Classic Series"
                            strCalloutBase = "CDHS"
                    End Select
                    ' The Majesta studio bases (UMJDHS, WMJDHS) are not in this list and always
                    ' come back without sizes.
                    If (strCalloutBase = "UDHS" Or strCalloutBase = "WDHS" _
                   Or strCalloutBase = "CDHS" Or strCalloutBase = "UMDHS" Or strCalloutBase = "WMDHS") _
                    And bLiteBar Then
                        strCalloutBase = strCalloutBase & PK_LookupAttribute(window, "281", "-", "-", strWidth)
                        strCalloutBase = strCalloutBase & PK_LookupAttribute(window, "281", "-", "-", strHeight)
                    End If
                End If
            ' Vinyl double-hung bays with a center picture arrive here through the rename above.
            Case "Double Hung Studio"
                If bIsVinyl Then
                    Select Case strCalloutSeries
                        Case "Latitude Series"
                            If eWinType = WindowTypes.Rectangle Then
                                ' The "1 7/16" Sash" frame is tested first, so it takes VRDHS even
                                ' in a remodeling configuration or with a 3 1/4" frame.
                                If strFrameType.Contains("1 7/16"" Sash") Then
                                    If bLiteBar Then
                                        strCalloutBase = "VRDHS"
                                    Else
                                        strCalloutBase = "VRDHSCUST"
                                    End If
                                ElseIf strFrameType.Contains("3 1/4""") Or window.ProductConfiguration = ProductConfigurations.Renovation_and_Remodeling Then
                                    If bLiteBar Then
                                        strCalloutBase = "VRS"
                                    Else
                                        strCalloutBase = "VRSCUST"
                                    End If

                                Else
                                    If bLiteBar Then
                                        strCalloutBase = "VDHS"
                                    Else
                                        strCalloutBase = "VDHSCUST"
                                    End If

                                End If
                            Else
                                ' Any non-rectangular Latitude studio gets "VGCUST-DH", which
                                ' takes no sizes.
                                strCalloutBase = "VGCUST-DH"
                            End If
                        ' Same Windquest rules as the casement/awning picture, including the
                        ' "Narrow" tag.
                        Case "Windquest Series"
                            If eWinType = WindowTypes.Rectangle Then
                                If bLiteBar Then
                                    strCalloutBase = "VKS"
                                Else
                                    strCalloutBase = "VKSCUST"
                                End If
                            ElseIf eWinType = WindowTypes.Octagon And bLiteBar And bIsTCQ And bIsStandardDrop Then
                                strCalloutBase = "VKSSS"
                            ElseIf eWinType = WindowTypes.Octagon And bIsTCQ Then
                                strCalloutBase = "VKSSSCUST"
                            Else
                                strCalloutBase = "VKGCUST"
                            End If
                            'Handle Narrow tag
                            If strFrameType.Contains("Narrow") And strCalloutBase.EndsWith("CUST") Then
                                strCalloutBase = Replace(strCalloutBase, "CUST", "NCUST")
                            ElseIf strFrameType.Contains("Narrow") Then
                                strCalloutBase = strCalloutBase & "N"
                            End If
                    End Select
                    ' Latitude lite-bar studio codes and the Windquest codes with their N forms
                    ' get sizes. CUST, NCUST and VGCUST codes come back bare.
                    If strCalloutBase = "VDHS" Or strCalloutBase = "VRS" Or strCalloutBase = "VKS" _
                        Or strCalloutBase = "VKSSS" Or strCalloutBase = "VKSN" Or strCalloutBase = "VKSSSN" _
                        Or strCalloutBase = "VRDHS" Then
                        strCalloutBase = strCalloutBase & PK_LookupAttribute(window, "281", "-", "-", strWidth)
                        strCalloutBase = strCalloutBase & PK_LookupAttribute(window, "281", "-", "-", strHeight)
                    End If
                Else
                    ' Here the product line is matched exactly, unlike the combined studio above,
                    ' which uses Contains.
                    Select Case strCalloutSeries
                        Case "Ultra Series"
                            Select Case strMilenixProductLine
                                Case "Magnum"
                                    strCalloutBase = "UMDHS"
                                Case "Majesta"
                                    strCalloutBase = "UMJDHS"
                                Case Else
                                    strCalloutBase = "UDHS"
                            End Select
                        Case "Heritage Series"
                            Select Case strMilenixProductLine
                                Case "Magnum"
                                    strCalloutBase = "WMDHS"
                                Case "Majesta"
                                    strCalloutBase = "WMJDHS"
                                Case Else
                                    strCalloutBase = "WDHS"
                            End Select
                        Case "Classic Series"
                            strCalloutBase = "CDHS"
                    End Select
                    ' Same list as the combined studio: Majesta studio bases are never given
                    ' sizes.
                    If (strCalloutBase = "UDHS" Or strCalloutBase = "WDHS" _
                    Or strCalloutBase = "CDHS" Or strCalloutBase = "UMDHS" Or strCalloutBase = "WMDHS") _
                    And bLiteBar Then
                        strCalloutBase = strCalloutBase & PK_LookupAttribute(window, "281", "-", "-", strWidth)
                        strCalloutBase = strCalloutBase & PK_LookupAttribute(window, "281", "-", "-", strHeight)
                    End If
                End If
            ' Vinyl single-hung bays with a center picture arrive here through the rename above.
            Case "Single Hung Studio"
                If bIsVinyl Then
                    Select Case strCalloutSeries
                        Case "Latitude Series"
                            If eWinType = WindowTypes.Rectangle Then
                                If bLiteBar Then
                                    strCalloutBase = "VSHS"
                                Else
                                    strCalloutBase = "VSHSCUST"
                                End If
                            ElseIf eWinType = WindowTypes.Octagon And bLiteBar And bIsTCQ And bIsStandardDrop Then
                                ' VSSS needs an octagon with lite bars, bIsTCQ and a standard
                                ' drop. An octagon with bIsTCQ but missing one of the others gets
                                ' VSSSCUST.
                                strCalloutBase = "VSSS"
                            ElseIf eWinType = WindowTypes.Octagon And bIsTCQ Then
                                strCalloutBase = "VSSSCUST"
                            Else
                                ' Every other shape, including an octagon without bIsTCQ, gets
                                ' "VGCUST-SH".
                                strCalloutBase = "VGCUST-SH"
                            End If
                        Case "Windquest Series"
                            If eWinType = WindowTypes.Rectangle Then
                                If bLiteBar Then
                                    strCalloutBase = "VKS"
                                Else
                                    strCalloutBase = "VKSCUST"
                                End If
                            ElseIf eWinType = WindowTypes.Octagon And bLiteBar And bIsTCQ And bIsStandardDrop Then
                                strCalloutBase = "VKSSS"
                            ElseIf eWinType = WindowTypes.Octagon And bIsTCQ Then
                                strCalloutBase = "VKSSSCUST"
                            Else
                                strCalloutBase = "VKGCUST"
                            End If
                            'Handle Narrow tag
                            If strFrameType.Contains("Narrow") And strCalloutBase.EndsWith("CUST") Then
                                strCalloutBase = Replace(strCalloutBase, "CUST", "NCUST")
                            ElseIf strFrameType.Contains("Narrow") Then
                                strCalloutBase = strCalloutBase & "N"
                            End If
                    End Select
                    ' The lite-bar Latitude and Windquest codes, with the Windquest N forms, get
                    ' sizes. CUST and VGCUST codes stay bare.
                    If strCalloutBase = "VSHS" Or strCalloutBase = "VSSS" Or strCalloutBase = "VKS" Or strCalloutBase = "VKSSS" Or strCalloutBase = "VKSN" Or strCalloutBase = "VKSSSN" Then
                        strCalloutBase = strCalloutBase & PK_LookupAttribute(window, "281", "-", "-", strWidth)
                        strCalloutBase = strCalloutBase & PK_LookupAttribute(window, "281", "-", "-", strHeight)
                    End If
                Else
                    ' Wood single-hung studios reuse the double-hung studio bases, so both kinds
                    ' of studio produce the same base codes.
                    Select Case strCalloutSeries
                        Case "Ultra Series"
                            Select Case strMilenixProductLine
                                Case "Magnum"
                                    strCalloutBase = "UMDHS"
                                Case "Majesta"
                                    strCalloutBase = "UMJDHS"
                                Case Else
                                    strCalloutBase = "UDHS"
                            End Select
                        Case "Heritage Series"
                            Select Case strMilenixProductLine
                                Case "Magnum"
                                    strCalloutBase = "WMDHS"
                                Case "Majesta"
                                    strCalloutBase = "WMJDHS"
                                Case Else
                                    strCalloutBase = "WDHS"
                            End Select
                        Case "Classic Series"
                            strCalloutBase = "CDHS"
                    End Select
                    ' Same list as the other studios: Majesta studio bases are never given sizes.
                    If (strCalloutBase = "UDHS" Or strCalloutBase = "WDHS" _
                    Or strCalloutBase = "CDHS" Or strCalloutBase = "UMDHS" Or strCalloutBase = "WMDHS") _
                    And bLiteBar Then
                        strCalloutBase = strCalloutBase & PK_LookupAttribute(window, "281", "-", "-", strWidth)
                        strCalloutBase = strCalloutBase & PK_LookupAttribute(window, "281", "-", "-", strHeight)
                    End If
                End If
            ' Vinyl units get no code here. Ultra and Heritage split first on product line using
            ' Contains and then on shape. Classic splits on shape alone.
            Case "Double/Single Hung Transom"
                If bIsVinyl Then
                Else
                    Select Case strCalloutSeries
                        Case "Ultra Series"
                            ' Magnum and Majesta get their transom code only as a rectangular
                            ' "Sash Set". Any other shape falls back to the corner or non-corner
                            ' transom code.
                            If strMilenixProductLine.Contains("Magnum") Then
                                ' Magnum needs a rectangle with a "Sash Set" frame. Otherwise the
                                ' corner flag picks URT or UTR, with or without lite bars.
                                If (eWinType = WindowTypes.Rectangle And strFrameType = "Sash Set") Then
                                    strCalloutBase = "UMDHT"
                                Else
                                    If bIsCornerSection Then
                                        strCalloutBase = "URT"
                                    Else
                                        strCalloutBase = "UTR"
                                    End If
                                End If
                            ElseIf strMilenixProductLine.Contains("Majesta") Then
                                If (eWinType = WindowTypes.Rectangle And strFrameType = "Sash Set") Then
                                    strCalloutBase = "UMJDHT"
                                Else
                                    If bIsCornerSection Then
                                        strCalloutBase = "URT"
                                    Else
                                        strCalloutBase = "UTR"
                                    End If
                                End If
                            ElseIf eWinType = WindowTypes.Rectangle And strFrameType = "Sash Set" Then
                                ' A rectangle with any other frame fails this test and every shape
                                ' test after it, so it ends at the URT or UTR fallback.
                                strCalloutBase = "UDHT"
                            ElseIf eWinType = WindowTypes.Swing_Door_Orientation Then
                                If bLiteBar Then
                                    strCalloutBase = "UFC"
                                End If
                            ElseIf eWinType = WindowTypes.Circle Then
                                If bLiteBar Then
                                    strCalloutBase = "UOV"
                                End If
                            ElseIf eWinType = WindowTypes.Hexagon Then
                                If bLiteBar Then
                                    strCalloutBase = "UEH"
                                End If
                            ElseIf eWinType = WindowTypes.Equal_Trapezoid Or eWinType = WindowTypes.Right_Trapezoid Then
                                ' With lite bars, trapezoids get "URT", the same text as the
                                ' corner fallback. They then get the same width lookup below.
                                If bLiteBar Then
                                    strCalloutBase = "URT"
                                End If
                            ElseIf eWinType = WindowTypes.Right_Quarter_Round Or eWinType = WindowTypes.Left_Quarter_Round Then
                                If bLiteBar Then
                                    strCalloutBase = "URTQR"
                                End If
                            Else
                                If bIsCornerSection Then
                                    strCalloutBase = "URT"
                                Else
                                    strCalloutBase = "UTR"
                                End If
                            End If
                        Case "Heritage Series"
                            If strMilenixProductLine.Contains("Magnum") Then
                                If (eWinType = WindowTypes.Rectangle And strFrameType = "Sash Set") Then
                                    strCalloutBase = "WMDHT"
                                Else
                                    If bIsCornerSection Then
                                        strCalloutBase = "WRT"
                                    Else
                                        strCalloutBase = "WTR"
                                    End If
                                End If
                            ElseIf strMilenixProductLine.Contains("Majesta") Then
                                If (eWinType = WindowTypes.Rectangle And strFrameType = "Sash Set") Then
                                    strCalloutBase = "WMJDHT"
                                Else
                                    If bIsCornerSection Then
                                        strCalloutBase = "WRT"
                                    Else
                                        strCalloutBase = "WTR"
                                    End If
                                End If
                            ElseIf eWinType = WindowTypes.Rectangle And strFrameType = "Sash Set" Then
                                strCalloutBase = "WDHT"
                            ElseIf eWinType = WindowTypes.Swing_Door_Orientation Then
                                If bLiteBar Then
                                    strCalloutBase = "WFC"
                                End If
                            ElseIf eWinType = WindowTypes.Circle Then
                                If bLiteBar Then
                                    strCalloutBase = "WOV"
                                End If
                            ElseIf eWinType = WindowTypes.Hexagon Then
                                If bLiteBar Then
                                    strCalloutBase = "WEH"
                                End If
                            ElseIf eWinType = WindowTypes.Equal_Trapezoid Or eWinType = WindowTypes.Right_Trapezoid Then
                                If bLiteBar Then
                                    strCalloutBase = "WRT"
                                End If
                            ElseIf eWinType = WindowTypes.Right_Quarter_Round Or eWinType = WindowTypes.Left_Quarter_Round Then
                                If bLiteBar Then
                                    strCalloutBase = "WRTQR"
                                End If
                            Else
                                If bIsCornerSection Then
                                    strCalloutBase = "WRT"
                                Else
                                    strCalloutBase = "WTR"
                                End If
                            End If
                        Case "Classic Series"
                            If (eWinType = WindowTypes.Rectangle And strFrameType = "Sash Set") Then
                                strCalloutBase = "CDHT"
                            ElseIf eWinType = WindowTypes.Swing_Door_Orientation Then
                                If bLiteBar Then
                                    strCalloutBase = "CFC"
                                End If
                            ElseIf eWinType = WindowTypes.Circle Then
                                If bLiteBar Then
                                    strCalloutBase = "COV"
                                End If
                            ElseIf eWinType = WindowTypes.Hexagon Then
                                If bLiteBar Then
                                    strCalloutBase = "CEH"
                                End If
                            ElseIf eWinType = WindowTypes.Equal_Trapezoid Or eWinType = WindowTypes.Right_Trapezoid Then
                                If bLiteBar Then
                                    strCalloutBase = "CRT"
                                End If
                            ElseIf eWinType = WindowTypes.Right_Quarter_Round Or eWinType = WindowTypes.Left_Quarter_Round Then
                                If bLiteBar Then
                                    strCalloutBase = "CRTQR"
                                End If
                            Else
                                If bIsCornerSection Then
                                    strCalloutBase = "CRT"
                                Else
                                    strCalloutBase = "CTR"
                                End If
                            End If
                    End Select
                    ' Door-orientation and circle shapes use the "FC-OV" width key and the rest
                    ' use "-". Only rectangles add a height and the "-1" suffix.
                    If strCalloutBase <> "" And bLiteBar Then
                        ' For example, a plain Ultra rectangle with a "Sash Set" frame becomes
                        ' "UDHT", the width code, the height code, then "-1". A rectangle that
                        ' fell to "UTR" gets the same two codes and "-1", because only the shape
                        ' is tested here.
                        If eWinType = WindowTypes.Swing_Door_Orientation Or eWinType = WindowTypes.Circle Then
                            strCalloutBase = strCalloutBase & PK_LookupAttribute(window, "281", "FC-OV", "Width", strWidth)
                        Else
                            strCalloutBase = strCalloutBase & PK_LookupAttribute(window, "281", "-", "-", strWidth)
                        End If
                        If eWinType = WindowTypes.Rectangle Then
                            strCalloutBase = strCalloutBase & PK_LookupAttribute(window, "281", "-", "-", strHeight)
                            strCalloutBase = strCalloutBase & "-" & "1"
                        End If
                    End If
                End If
            ' Vinyl Latitude and Windquest have their own codes here. The wood branch reuses the
            ' casement/awning transom K bases and width-part rules.
            Case "Double Hung Transom"
                'Note there is no forgent transom unit
                If bIsVinyl Then
                    Select Case strCalloutSeries
                        Case "Latitude Series"
                            If eWinType = WindowTypes.Rectangle Then
                                ' A 3 1/4" frame picks the VRS codes for rectangles and rules out
                                ' every shaped Latitude code. Those shapes then go to "VGCUST-DH".
                                If strFrameType.Contains("3 1/4""") Then
                                    If bLiteBar Then
                                        strCalloutBase = "VRS"
                                    Else
                                        strCalloutBase = "VRSCUST"
                                    End If
                                Else
                                    If bLiteBar Then
                                        strCalloutBase = "VDT"
                                    Else
                                        strCalloutBase = "VDTCUST"
                                    End If
                                End If
                            ElseIf eWinType = WindowTypes.Octagon_Cut_Corners And bLiteBar _
                                    And Not strFrameType.Contains("3 1/4""") Then
                                ' The cut-corner octagon needs lite bars and a frame other than 3
                                ' 1/4", but not bIsTCQ.
                                strCalloutBase = "VDHGOCT"
                            ElseIf eWinType = WindowTypes.Rectangle_Radius_Top And bLiteBar _
                                And bIsTCQ And Not strFrameType.Contains("3 1/4""") Then
                                strCalloutBase = "VDR"
                            ElseIf eWinType = WindowTypes.Trapezoid And bLiteBar _
                                And bIsTCQ And Not strFrameType.Contains("3 1/4""") Then
                                strCalloutBase = "VDQ"
                            ElseIf eWinType = WindowTypes.Octagon And bLiteBar _
                                And bIsTCQ And Not strFrameType.Contains("3 1/4""") Then
                                strCalloutBase = "VDSG"
                            Else
                                strCalloutBase = "VGCUST-DH"
                            End If
                        Case "Windquest Series"
                            If eWinType = WindowTypes.Rectangle Then
                                If bLiteBar Then
                                    strCalloutBase = "VKT"
                                Else
                                    strCalloutBase = "VKTCUST"
                                End If
                            ElseIf eWinType = WindowTypes.Octagon_Cut_Corners And bLiteBar Then
                                strCalloutBase = "VKGOCT"
                            ElseIf eWinType = WindowTypes.Rectangle_Radius_Top And bLiteBar And bIsTCQ Then
                                strCalloutBase = "VKR"
                            ElseIf eWinType = WindowTypes.Trapezoid And bLiteBar And bIsTCQ Then
                                strCalloutBase = "VKQ"
                            ElseIf eWinType = WindowTypes.Octagon And bLiteBar And bIsTCQ Then
                                strCalloutBase = "VKSG"
                            Else
                                strCalloutBase = "VKGCUST"
                            End If
                            'Handle Narrow tag
                            If strFrameType.Contains("Narrow") And strCalloutBase.EndsWith("CUST") Then
                                strCalloutBase = Replace(strCalloutBase, "CUST", "NCUST")
                            ElseIf strFrameType.Contains("Narrow") Then
                                strCalloutBase = strCalloutBase & "N"
                            End If
                    End Select
                    ' The list holds the lite-bar Latitude and Windquest codes and their N forms.
                    ' CUST and VGCUST codes come back bare.
                    If strCalloutBase = "VDT" Or strCalloutBase = "VDHGOCT" Or strCalloutBase = "VDR" _
                        Or strCalloutBase = "VDQ" Or strCalloutBase = "VDSG" Or strCalloutBase = "VRS" _
                        Or strCalloutBase = "VKT" Or strCalloutBase = "VKGOCT" Or strCalloutBase = "VKR" Or strCalloutBase = "VKQ" _
                        Or strCalloutBase = "VKSG" Or strCalloutBase = "VKTN" Or strCalloutBase = "VKGOCTN" Or strCalloutBase = "VKRN" _
                        Or strCalloutBase = "VKQN" Or strCalloutBase = "VKSGN" Then
                        strCalloutBase = strCalloutBase & PK_LookupAttribute(window, "281", "-", "-", strWidth)
                        ' Rectangles and cut-corner octagons get a height code. Other shapes are
                        ' priced by width alone.
                        If eWinType = WindowTypes.Rectangle Or eWinType = WindowTypes.Octagon_Cut_Corners Then strCalloutBase = strCalloutBase & PK_LookupAttribute(window, "281", "-", "-", strHeight)
                    End If
                Else
                    Select Case strCalloutSeries
                        Case "Ultra Series"
                            ' Without parentheses, And binds tighter than Or. So a rectangle takes
                            ' this branch whatever its frame type. Only an octagon also needs
                            ' bIsTCQ and a "Sash Set" frame. The picture and transom cases above
                            ' group the shape test in parentheses, so there the frame rule applies
                            ' to rectangles too.
                            If eWinType = WindowTypes.Rectangle Or eWinType = WindowTypes.Octagon And bIsTCQ _
                            And strFrameType = "Sash Set" Then
                                If bLiteBar Then
                                    strCalloutBase = "KU"
                                ElseIf strUnitType = "Oversized" Then
                                    If bIsCornerSection Then
                                        strCalloutBase = "URT"
                                    Else
                                        strCalloutBase = "UTR"
                                    End If
                                Else
                                    strCalloutBase = "UCSP"
                                End If
                            ElseIf eWinType = WindowTypes.Hexagon Then
                                If bLiteBar Then
                                    strCalloutBase = "UEHK"
                                End If
                            ElseIf eWinType = WindowTypes.Equal_Trapezoid Or eWinType = WindowTypes.Right_Trapezoid Then
                                If bLiteBar Then
                                    strCalloutBase = "URTK"
                                End If
                            ElseIf eWinType = WindowTypes.Right_Quarter_Round Or eWinType = WindowTypes.Left_Quarter_Round Then
                                If bLiteBar Then
                                    strCalloutBase = "URTQR"
                                End If
                            Else
                                If bIsCornerSection Then
                                    strCalloutBase = "URT"
                                Else
                                    strCalloutBase = "UTR"
                                End If
                            End If
                        Case "Heritage Series"
                            ' As in the Ultra case, And binds before Or. A rectangle enters here
                            ' with any frame type, and only the octagon needs bIsTCQ and a "Sash
                            ' Set" frame.
                            If eWinType = WindowTypes.Rectangle Or eWinType = WindowTypes.Octagon And bIsTCQ _
                                And strFrameType = "Sash Set" Then
                                If bLiteBar Then
                                    strCalloutBase = "KW"
                                ElseIf strUnitType = "Oversized" Then
                                    If bIsCornerSection Then
                                        strCalloutBase = "WRT"
                                    Else
                                        strCalloutBase = "WTR"
                                    End If
                                Else
                                    strCalloutBase = "WCSP"
                                End If
                            ElseIf eWinType = WindowTypes.Hexagon Then
                                If bLiteBar Then
                                    strCalloutBase = "WEHK"
                                End If
                            ElseIf eWinType = WindowTypes.Equal_Trapezoid Or eWinType = WindowTypes.Right_Trapezoid Then
                                If bLiteBar Then
                                    strCalloutBase = "WRTK"
                                End If
                            ElseIf eWinType = WindowTypes.Right_Quarter_Round Or eWinType = WindowTypes.Left_Quarter_Round Then
                                If bLiteBar Then
                                    strCalloutBase = "WRTQR"
                                End If
                            Else
                                If bIsCornerSection Then
                                    strCalloutBase = "WRT"
                                Else
                                    strCalloutBase = "WTR"
                                End If
                            End If
                        Case "Classic Series"
                            ' As in the Ultra case, And binds before Or. A rectangle enters here
                            ' with any frame type, and only the octagon needs bIsTCQ and a "Sash
                            ' Set" frame.
                            If eWinType = WindowTypes.Rectangle Or eWinType = WindowTypes.Octagon And bIsTCQ _
                                And strFrameType = "Sash Set" Then
                                If bLiteBar Then
                                    strCalloutBase = "KC"
                                ElseIf strUnitType = "Oversized" Then
                                    If bIsCornerSection Then
                                        strCalloutBase = "CRT"
                                    Else
                                        strCalloutBase = "CTR"
                                    End If
                                Else
                                    strCalloutBase = "CCSP"
                                End If
                            ElseIf eWinType = WindowTypes.Hexagon Then
                                If bLiteBar Then
                                    strCalloutBase = "CEHK"
                                End If
                            ElseIf eWinType = WindowTypes.Equal_Trapezoid Or eWinType = WindowTypes.Right_Trapezoid Then
                                If bLiteBar Then
                                    strCalloutBase = "CRTK"
                                End If
                            ElseIf eWinType = WindowTypes.Right_Quarter_Round Or eWinType = WindowTypes.Left_Quarter_Round Then
                                If bLiteBar Then
                                    strCalloutBase = "CRTQR"
                                End If
                            Else
                                If bIsCornerSection Then
                                    strCalloutBase = "CRT"
                                Else
                                    strCalloutBase = "CTR"
                                End If
                            End If
                    End Select
                    'Ok, if it is KU, KW, or KC, put in the width Attribute differently
                    If strCalloutBase = "KU" Or strCalloutBase = "KW" Or strCalloutBase = "KC" Then
                        ' Same width-part rule as the casement transom. The part picks both the
                        ' height key and the suffix, so the two lookups must stay in this order.
                        strCalloutPart = PK_LookupAttribute(window, "281", "AWP-AWT", "Width", strWidth)
                        'See notes on the callout choice factor for explanation of the next few lines
                        If strHeight = "1-4" Or strHeight = "1-8" Then strCalloutPart = PK_LookupAttribute(window, "281", "CSP-CST", "Width", strWidth)
                        'LL Values of strCalloutPart are formatted weird, not like those for other products
                        Select Case strCalloutPart
                            Case "26", "28", "30", "36"
                                strCalloutBase = strCalloutBase & strCalloutPart
                                strCalloutBase = strCalloutBase & PK_LookupAttribute(window, "281", "-", "-", strHeight)
                                strCalloutBase = strCalloutBase & "1"
                            Case "46"
                                strCalloutBase = strCalloutBase & strCalloutPart
                                strCalloutBase = strCalloutBase & PK_LookupAttribute(window, "281", "-", "-", strHeight)
                                strCalloutBase = strCalloutBase & "P"
                            Case "S1", "N1", "W1", "L1", "X1", "C1", "E1"
                                strCalloutBase = strCalloutBase & strCalloutPart
                                strCalloutBase = strCalloutBase & PK_LookupAttribute(window, "281", "CS", "Height", strHeight)
                            Case Else 'all other codes end in P
                                strCalloutBase = strCalloutBase & strCalloutPart
                                strCalloutBase = strCalloutBase & PK_LookupAttribute(window, "281", "CS", "Height", strHeight)
                                strCalloutBase = strCalloutBase & "P"
                        End Select
                    ElseIf strCalloutBase <> "" And bLiteBar Then
                        ' Bases other than K use the "-" width key here. The casement/awning
                        ' transom uses "FC-OV" or "CST-AWT-Radius" instead.
                        strCalloutBase = strCalloutBase & PK_LookupAttribute(window, "281", "-", "-", strWidth)
                        ' Rectangles and cut-corner octagons get a height code. Other shaped
                        ' transoms get width only.
                        If eWinType = WindowTypes.Rectangle Or eWinType = WindowTypes.Octagon_Cut_Corners Then
                            strCalloutBase = strCalloutBase & PK_LookupAttribute(window, "281", "-", "-", strHeight)
                        End If
                    End If
                End If
            ' The vinyl branch mirrors the double-hung transom with SH names. The wood branch uses
            ' the studio bases instead of the K transom logic.
            Case "Single Hung Transom"
                'Note there is no forgent transom unit
                If bIsVinyl Then
                    Select Case strCalloutSeries
                        Case "Latitude Series"
                            If eWinType = WindowTypes.Rectangle Then
                                If bLiteBar Then
                                    strCalloutBase = "VSHT"
                                Else
                                    strCalloutBase = "VSHTCUST"
                                End If
                            ElseIf eWinType = WindowTypes.Octagon_Cut_Corners And bLiteBar Then
                                ' VSHGOCT needs only lite bars. The radius-top, trapezoid and
                                ' octagon codes also need bIsTCQ.
                                strCalloutBase = "VSHGOCT"
                            ElseIf eWinType = WindowTypes.Rectangle_Radius_Top And bLiteBar And bIsTCQ Then
                                strCalloutBase = "VSR"
                            ElseIf eWinType = WindowTypes.Trapezoid And bLiteBar And bIsTCQ Then
                                strCalloutBase = "VSQ"
                            ElseIf eWinType = WindowTypes.Octagon And bLiteBar And bIsTCQ Then
                                strCalloutBase = "VSSG"
                            Else
                                strCalloutBase = "VGCUST-SH"
                            End If
                        Case "Windquest Series"
                            If eWinType = WindowTypes.Rectangle Then
                                If bLiteBar Then
                                    strCalloutBase = "VKT"
                                Else
                                    strCalloutBase = "VKTCUST"
                                End If
                            ElseIf eWinType = WindowTypes.Octagon_Cut_Corners And bLiteBar Then
                                strCalloutBase = "VKGOCT"
                            ElseIf eWinType = WindowTypes.Rectangle_Radius_Top And bLiteBar And bIsTCQ Then
                                strCalloutBase = "VKR"
                            ElseIf eWinType = WindowTypes.Trapezoid And bLiteBar And bIsTCQ Then
                                strCalloutBase = "VKQ"
                            ElseIf eWinType = WindowTypes.Octagon And bLiteBar And bIsTCQ Then
                                strCalloutBase = "VKSG"
                            Else
                                strCalloutBase = "VKGCUST"
                            End If
                            'Handle Narrow tag
                            If strFrameType.Contains("Narrow") And strCalloutBase.EndsWith("CUST") Then
                                strCalloutBase = Replace(strCalloutBase, "CUST", "NCUST")
                            ElseIf strFrameType.Contains("Narrow") Then
                                strCalloutBase = strCalloutBase & "N"
                            End If
                    End Select
                    ' The lite-bar Latitude and Windquest codes, with the Windquest N forms, get
                    ' sizes. CUST and VGCUST codes come back bare.
                    If strCalloutBase = "VSHT" Or strCalloutBase = "VSHGOCT" Or strCalloutBase = "VSR" _
                        Or strCalloutBase = "VSQ" Or strCalloutBase = "VSSG" Or strCalloutBase = "VKT" _
                        Or strCalloutBase = "VKGOCT" Or strCalloutBase = "VKR" Or strCalloutBase = "VKQ" _
                        Or strCalloutBase = "VKSG" Or strCalloutBase = "VKTN" Or strCalloutBase = "VKGOCTN" Or strCalloutBase = "VKRN" _
                        Or strCalloutBase = "VKQN" Or strCalloutBase = "VKSGN" Then
                        strCalloutBase = strCalloutBase & PK_LookupAttribute(window, "281", "-", "-", strWidth)
                        ' Rectangles and cut-corner octagons get a height code. Other shapes are
                        ' priced by width alone.
                        If eWinType = WindowTypes.Rectangle Or eWinType = WindowTypes.Octagon_Cut_Corners Then strCalloutBase = strCalloutBase & PK_LookupAttribute(window, "281", "-", "-", strHeight)
                    End If
                Else
                    Select Case strCalloutSeries
                        Case "Ultra Series"
                            Select Case strMilenixProductLine
                                Case "Magnum"
                                    strCalloutBase = "UMDHS"
                                Case "Majesta"
                                    strCalloutBase = "UMJDHS"
                                Case Else
                                    strCalloutBase = "UDHS"
                            End Select
                        Case "Heritage Series"
                            Select Case strMilenixProductLine
                                Case "Magnum"
                                    strCalloutBase = "WMDHS"
                                Case "Majesta"
                                    strCalloutBase = "WMJDHS"
                                Case Else
                                    strCalloutBase = "WDHS"
                            End Select
                        Case "Classic Series"
                            strCalloutBase = "CDHS"
                    End Select
                    ' Wood single-hung transoms reuse the double-hung studio bases, so their codes
                    ' match the studios'.
                    If (strCalloutBase = "UDHS" Or strCalloutBase = "WDHS" _
                    Or strCalloutBase = "CDHS" Or strCalloutBase = "UMDHS" Or strCalloutBase = "WMDHS") _
                    And bLiteBar Then
                        strCalloutBase = strCalloutBase & PK_LookupAttribute(window, "281", "-", "-", strWidth)
                        strCalloutBase = strCalloutBase & PK_LookupAttribute(window, "281", "-", "-", strHeight)
                    End If
                End If
            ' Only Forgent vinyl units get a code here. Wood units and the other vinyl series end
            ' as "Callout Not Found".
            Case "Double Hung Studio Sash Set"
                If bIsVinyl Then
                    Select Case strCalloutSeries
                        Case "Forgent Series"
                            If bIsForgent2_0 Then
                                If bLiteBar Then
                                    ' Forgent 2.0 uses the MNC prefix, and other Forgent units use
                                    ' the plain M codes.
                                    strCalloutBase = "MNCDPT"
                                Else
                                    strCalloutBase = "MNCDPTCUST"
                                End If
                            Else
                                If bLiteBar Then
                                    strCalloutBase = "MDPT"
                                Else
                                    strCalloutBase = "MDPTCUST"
                                End If
                            End If
                    End Select
                    ' For example "MNCDPT" becomes "MNCDPT", the width code, then the height code.
                    If strCalloutBase = "MDPT" Or strCalloutBase = "MNCDPT" Then
                        strCalloutBase = strCalloutBase & PK_LookupAttribute(window, "281", "-", "-", strWidth)
                        strCalloutBase = strCalloutBase & PK_LookupAttribute(window, "281", "-", "-", strHeight)
                    End If
                End If
            ' Forgent 2.0 and other Forgent units follow the same pattern with different prefixes.
            ' Rectangles choose between the DST codes, and any other shape gets a fixed RG CUST
            ' code.
            Case "Double Hung Direct Set"
                If bIsVinyl Then
                    Select Case strCalloutSeries
                        Case "Forgent Series"
                            If bIsForgent2_0 Then
                                If eWinType = WindowTypes.Rectangle Then
                                    If bLiteBar Then
                                        strCalloutBase = "MNCDST"
                                    Else
                                        strCalloutBase = "MNCDSTCUST"
                                    End If
                                Else
                                    ' Non-rectangular direct sets always get the RG CUST code
                                    ' without sizes.
                                    strCalloutBase = "MNCRGCUST"
                                End If
                            Else
                                If eWinType = WindowTypes.Rectangle Then
                                    If bLiteBar Then
                                        strCalloutBase = "MDST"
                                    Else
                                        strCalloutBase = "MDSTCUST"
                                    End If
                                Else
                                    strCalloutBase = "MRGCUST"
                                End If
                            End If
                    End Select
                    If strCalloutBase = "MDST" Or strCalloutBase = "MNCDST" Then
                        strCalloutBase = strCalloutBase & PK_LookupAttribute(window, "281", "-", "-", strWidth)
                        strCalloutBase = strCalloutBase & PK_LookupAttribute(window, "281", "-", "-", strHeight)
                    End If
                End If
            ' Only Forgent vinyl sliding windows have a code. Wood units end as "Callout Not
            ' Found".
            Case "Sliding Window"
                If bIsVinyl Then
                    Select Case strCalloutSeries
                        Case "Forgent Series"
                            If bIsForgent2_0 Then
                                If bLiteBar Then
                                    strCalloutBase = "MNCSL"
                                Else
                                    strCalloutBase = "MNCSLCUST"
                                End If
                            Else
                                If bLiteBar Then
                                    strCalloutBase = "MSL"
                                Else
                                    strCalloutBase = "MSLCUST"
                                End If
                            End If
                    End Select
                    If strCalloutBase = "MSL" Or strCalloutBase = "MNCSL" Then
                        strCalloutBase = strCalloutBase & PK_LookupAttribute(window, "281", "-", "-", strWidth)
                        strCalloutBase = strCalloutBase & PK_LookupAttribute(window, "281", "-", "-", strHeight)
                    End If
                End If
            ' Vinyl units get no code. Each wood series has a remod base, chosen when both sizes
            ' contain "Remod".
            Case "Single Sliding Window"
                If bIsVinyl Then
                Else
                    Select Case strCalloutSeries
                        Case "Ultra Series"
                            ' The remod base needs both width and height to contain "Remod". The
                            ' test is case-sensitive.
                            If strWidth.Contains("Remod") And strHeight.Contains("Remod") Then
                                ' If only one size contains "Remod", the plain USSL base is
                                ' chosen. The size test below then leaves it bare, because the two
                                ' sizes disagree.
                                strCalloutBase = "UARSSL"
                            Else
                                strCalloutBase = "USSL"
                            End If
                        Case "Heritage Series"
                            If strWidth.Contains("Remod") And strHeight.Contains("Remod") Then
                                strCalloutBase = "ARWSSL"
                            Else
                                strCalloutBase = "WSSL"
                            End If
                        Case "Classic Series"
                            If strWidth.Contains("Remod") And strHeight.Contains("Remod") Then
                                strCalloutBase = "ARCSSL"
                            Else
                                strCalloutBase = "CSSL"

                            End If
                    End Select
                    ' Sizes are added only when width and height agree on "Remod". A unit with
                    ' only one remod size keeps the bare base.
                    If strCalloutBase <> "" And bLiteBar And ((strWidth.Contains("Remod") And strHeight.Contains("Remod")) _
                        Or (Not strWidth.Contains("Remod") And Not strHeight.Contains("Remod"))) Then
                        ' For example "USSL" becomes "USSL", the width code, the height code, then
                        ' "-1".
                        strCalloutBase = strCalloutBase & PK_LookupAttribute(window, "281", "-", "-", strWidth)
                        strCalloutBase = strCalloutBase & PK_LookupAttribute(window, "281", "-", "-", strHeight)
                        strCalloutBase = strCalloutBase & "-" & "1"
                    End If
                End If
            ' Same layout as the single sliding window, with SL bases.
            Case "Sliders", "Double Sliding Window"
                If bIsVinyl Then
                Else
                    Select Case strCalloutSeries
                        Case "Ultra Series"
                            If strWidth.Contains("Remod") And strHeight.Contains("Remod") Then
                                strCalloutBase = "UARSL"
                            Else
                                strCalloutBase = "USL"
                            End If
                        Case "Heritage Series"
                            If strWidth.Contains("Remod") And strHeight.Contains("Remod") Then
                                strCalloutBase = "ARWSL"
                            Else
                                strCalloutBase = "WSL"
                            End If
                        Case "Classic Series"
                            If strWidth.Contains("Remod") And strHeight.Contains("Remod") Then
                                strCalloutBase = "ARCSL"
                            Else
                                strCalloutBase = "CSL"

                            End If
                    End Select
                    ' Sizes are added only when width and height agree on "Remod", then "-1" is
                    ' appended.
                    If strCalloutBase <> "" And bLiteBar And ((strWidth.Contains("Remod") And strHeight.Contains("Remod")) _
                        Or (Not strWidth.Contains("Remod") And Not strHeight.Contains("Remod"))) Then
                        strCalloutBase = strCalloutBase & PK_LookupAttribute(window, "281", "-", "-", strWidth)
                        strCalloutBase = strCalloutBase & PK_LookupAttribute(window, "281", "-", "-", strHeight)
                        strCalloutBase = strCalloutBase & "-" & "1"
                    End If
                End If
            ' Vinyl picks Latitude codes by frame or Forgent codes. Wood picks remod or plain TSL
            ' bases by the two size texts.
            Case "Triple Sliders", "Triple Sliding Window"
                'Not available vinyl commercial, or commercial swing door bay
                If bIsVinyl Then
                    ' Vinyl triple sliders with bIsTCQ set get no code and end as "Callout Not
                    ' Found".
                    If bIsTCQ Then
                    Else
                        Select Case strCalloutSeries
                            Case "Latitude Series"
                                ' A 3 1/4" frame picks the VRTS codes, and any other frame picks
                                ' VTS.
                                If strFrameType.Contains("3 1/4""") Then
                                    If bLiteBar Then
                                        strCalloutBase = "VRTS"
                                    Else
                                        strCalloutBase = "VRTSCUST"
                                    End If
                                Else
                                    If bLiteBar Then
                                        strCalloutBase = "VTS"
                                    Else
                                        strCalloutBase = "VTSCUST"
                                    End If
                                End If
                            Case "Forgent Series"
                                ' Forgent units other than 2.0 always get the CUST code, so they
                                ' never carry sizes.
                                If Not bIsForgent2_0 Then
                                    strCalloutBase = "MTSWCUST"
                                Else
                                    If bLiteBar Then
                                        strCalloutBase = "MNCTSW"
                                    Else
                                        strCalloutBase = "MNCTSWCUST"
                                    End If
                                End If
                        End Select
                        ' CUST codes, MTSWCUST among them, come back bare.
                        If strCalloutBase = "VTS" Or strCalloutBase = "VRTS" Or strCalloutBase = "MNCTSW" Then
                            strCalloutBase = strCalloutBase & PK_LookupAttribute(window, "281", "-", "-", strWidth)
                            strCalloutBase = strCalloutBase & PK_LookupAttribute(window, "281", "-", "-", strHeight)
                        End If
                    End If
                Else
                    ' Remod needs both width and height to contain "Remod".
                    Select Case strCalloutSeries
                        Case "Ultra Series"
                            If strWidth.Contains("Remod") And strHeight.Contains("Remod") Then
                                strCalloutBase = "UARTSL"
                            Else
                                strCalloutBase = "UTSL"
                            End If
                        Case "Heritage Series"
                            If strWidth.Contains("Remod") And strHeight.Contains("Remod") Then
                                strCalloutBase = "ARWTSL"
                            Else
                                strCalloutBase = "WTSL"
                            End If
                        Case "Classic Series"
                            If strWidth.Contains("Remod") And strHeight.Contains("Remod") Then
                                strCalloutBase = "ARCTSL"
                            Else
                                strCalloutBase = "CTSL"
                            End If
                    End Select
                    ' Triple sliders get no suffix, unlike single and double sliders, which end in
                    ' "-1".
                    If strCalloutBase <> "" And bLiteBar And ((strWidth.Contains("Remod") And strHeight.Contains("Remod")) _
                        Or (Not strWidth.Contains("Remod") And Not strHeight.Contains("Remod"))) Then
                        strCalloutBase = strCalloutBase & PK_LookupAttribute(window, "281", "-", "-", strWidth)
                        strCalloutBase = strCalloutBase & PK_LookupAttribute(window, "281", "-", "-", strHeight)
                    End If
                End If
            ' Quad sliders follow the triple slider pattern and also take no suffix after the
            ' sizes.
            Case "Quad Sliding Window"
                If bIsVinyl Then
                Else
                    Select Case strCalloutSeries
                        Case "Ultra Series"
                            If strWidth.Contains("Remod") And strHeight.Contains("Remod") Then
                                strCalloutBase = "UARQSL"
                            Else
                                strCalloutBase = "UQSL"
                            End If
                        Case "Heritage Series"
                            If strWidth.Contains("Remod") And strHeight.Contains("Remod") Then
                                strCalloutBase = "ARWQSL"
                            Else
                                strCalloutBase = "WQSL"
                            End If
                        Case "Classic Series"
                            If strWidth.Contains("Remod") And strHeight.Contains("Remod") Then
                                strCalloutBase = "ARCQSL"
                            Else
                                strCalloutBase = "CQSL"
                            End If
                    End Select
                    If strCalloutBase <> "" And bLiteBar And ((strWidth.Contains("Remod") And strHeight.Contains("Remod")) _
                        Or (Not strWidth.Contains("Remod") And Not strHeight.Contains("Remod"))) Then
                        strCalloutBase = strCalloutBase & PK_LookupAttribute(window, "281", "-", "-", strWidth)
                        strCalloutBase = strCalloutBase & PK_LookupAttribute(window, "281", "-", "-", strHeight)
                    End If
                End If
            ' Vinyl only: Latitude and Windquest each pick a lite-bar base or a CUST base.
            Case "Single Slider"
                If bIsVinyl Then
                    Select Case strCalloutSeries
                        Case "Latitude Series"
                            If bLiteBar Then
                                strCalloutBase = "VSS"
                            Else
                                strCalloutBase = "VSSCUST"
                            End If
                        Case "Windquest Series"
                            If bLiteBar Then
                                strCalloutBase = "VKSS"
                            Else
                                strCalloutBase = "VKSSCUST"
                            End If
                    End Select
                    If strCalloutBase = "VSS" Or strCalloutBase = "VKSS" Then
                        strCalloutBase = strCalloutBase & PK_LookupAttribute(window, "281", "-", "-", strWidth)
                        strCalloutBase = strCalloutBase & PK_LookupAttribute(window, "281", "-", "-", strHeight)
                    End If
                Else
                    'Single slider is not offered in wood
                End If
            ' Vinyl Latitude only, split by frame like the triple slider.
            Case "Double Slider"
                If bIsVinyl Then
                    Select Case strCalloutSeries
                        Case "Latitude Series"
                            If strFrameType.Contains("3 1/4""") Then
                                If bLiteBar Then
                                    strCalloutBase = "VRDS"
                                Else
                                    strCalloutBase = "VRDSCUST"
                                End If
                            Else
                                If bLiteBar Then
                                    strCalloutBase = "VDS"
                                Else
                                    strCalloutBase = "VDSCUST"
                                End If
                            End If
                    End Select
                    If strCalloutBase = "VDS" Or strCalloutBase = "VRDS" Then
                        strCalloutBase = strCalloutBase & PK_LookupAttribute(window, "281", "-", "-", strWidth)
                        strCalloutBase = strCalloutBase & PK_LookupAttribute(window, "281", "-", "-", strHeight)
                    End If
                Else
                    'Double slider is not offered in wood
                End If
            ' Vinyl Latitude only. VPSCUST stays bare.
            Case "Picture Sliders"
                If bIsVinyl Then
                    Select Case strCalloutSeries
                        Case "Latitude Series"
                            If bLiteBar Then
                                strCalloutBase = "VPS"
                            Else
                                strCalloutBase = "VPSCUST"
                            End If
                    End Select
                    If strCalloutBase = "VPS" Then
                        strCalloutBase = strCalloutBase & PK_LookupAttribute(window, "281", "-", "-", strWidth)
                        strCalloutBase = strCalloutBase & PK_LookupAttribute(window, "281", "-", "-", strHeight)
                    End If
                Else
                    'Picture slider is not offered in wood
                End If
            ' Wood tilt-turns get a fixed code with no lite-bar test and no sizes. Other wood
            ' series end as "Callout Not Found".
            Case "Tilt-Turn"
                'Not available door orientation, commercial, or commercial swing door bay
                If bIsVinyl Then
                    If bIsTCQ Then
                    Else
                        Select Case strCalloutSeries
                            Case "Teutonic Series"
                                ' The Teutonic tilt-turn is always a CUST code and never gets
                                ' sizes.
                                strCalloutBase = "V4OCUST"
                        End Select
                    End If

                Else
                    Select Case strCalloutSeries
                        Case "Ultra Series"
                            strCalloutBase = "UMTT"
                        Case "Heritage Series"
                            strCalloutBase = "MTT"
                        Case Else
                            'Do nothing
                    End Select
                End If
            ' No vinyl or lite-bar test here. An Ultra unit of either material gets "UMTTP" with
            ' no sizes.
            Case "Tilt-Turn Picture"
                'Only available in Ultra wood
                Select Case strCalloutSeries
                    Case "Ultra Series"
                        strCalloutBase = "UMTTP"
                    Case Else
                        'Do nothing
                End Select
            ' Same as the tilt-turn picture: Ultra gets a fixed code, and nothing else is added.
            Case "Tilt-Turn Transom"
                'Only available in Ultra wood
                Select Case strCalloutSeries
                    Case "Ultra Series"
                        strCalloutBase = "UMTTT"
                    Case Else
                        'Do nothing
                End Select
            ' AllStat first, then the vinyl Latitude codes, then the wood series codes, which add
            ' the corner, remod, modular and inswing suffix rules.
            Case "Exterior Swinging Door"
                ' Local to this case and read only in the Latitude branch below.
                Dim bIsFrenchHinged As Boolean
                bIsFrenchHinged = CSSharedFunctions.CC_IsFrenchHinged(window)
                If bIsAllStat Then
                    ' Any operation other than "Inswing" or "Outswing" leaves the base empty, so
                    ' the result is "Callout Not Found".
                    If strOperation = "Inswing" Then
                        ' ARI and ARX take no sizes.
                        strCalloutBase = "ARI"
                    ElseIf strOperation = "Outswing" Then
                        strCalloutBase = "ARX"
                    End If
                ElseIf bIsVinyl Then
                    ' Vinyl doors with bIsTCQ set get no code.
                    If bIsTCQ Then
                    Else
                        Select Case strCalloutSeries
                            Case "Latitude Series"
                                ' Hinging "SDLT" selects VHDFN for a "Direct Set" frame and VHDFW
                                ' for any other frame. French-hinged units get VFDR, and the rest
                                ' get VHDR.
                                If strHinging = "SDLT" Then
                                    ' The frame must equal "Direct Set" exactly to pick VHDFN. Any
                                    ' other frame with SDLT hinging picks VHDFW.
                                    If strFrameType = "Direct Set" Then
                                        If bLiteBar Then
                                            strCalloutBase = "VHDFN"
                                        Else
                                            strCalloutBase = "VHDFNCUST"
                                        End If
                                    Else
                                        If bLiteBar Then
                                            strCalloutBase = "VHDFW"
                                        Else
                                            strCalloutBase = "VHDFWCUST"
                                        End If
                                    End If
                                ElseIf bIsFrenchHinged Then
                                    If bLiteBar Then
                                        strCalloutBase = "VFDR"
                                    Else
                                        strCalloutBase = "VFDRCUST"
                                    End If
                                Else
                                    If bLiteBar Then
                                        strCalloutBase = "VHDR"
                                    Else
                                        strCalloutBase = "VHDRCUST"
                                    End If
                                End If
                        End Select
                        ' Only the four lite-bar Latitude codes get sizes. CUST codes stay bare.
                        If strCalloutBase = "VHDFN" Or strCalloutBase = "VHDFW" _
                                Or strCalloutBase = "VFDR" Or strCalloutBase = "VHDR" Then
                            strCalloutBase = strCalloutBase & PK_LookupAttribute(window, "281", "-", "-", strWidth)
                            strCalloutBase = strCalloutBase & PK_LookupAttribute(window, "281", "-", "-", strHeight)
                        End If
                    End If
                Else
                    Select Case strCalloutSeries
                        Case "Ultra Series"
                            If strSash_P_R_Options = " (Craftsman)" Then
                                strCalloutBase = "UCR"
                            ElseIf strMaterial = "Fiberglass" Or strMaterial.Contains("Steel") Then
                                ' A corner section gets "UKDR" here and then "CORNER" below,
                                ' giving "UKDRCORNER". A non-corner door without lite bars also
                                ' gets "UKDR", which comes back bare.
                                If bLiteBar And Not bIsCornerSection Then
                                    strCalloutBase = "UDR"
                                Else
                                    strCalloutBase = "UKDR"
                                End If
                            ElseIf strWidth.Contains("Remod") And strHeight.Contains("Remod") Then
                                ' The material test runs first, so a fiberglass or steel door with
                                ' remod sizes still gets UDR or UKDR, not SPU.
                                strCalloutBase = "SPU"
                            Else
                                strCalloutBase = "UXD"
                            End If
                        Case "Heritage Series"
                            If strSash_P_R_Options = " (Craftsman)" Then
                                strCalloutBase = "WCR"
                            ElseIf strMaterial = "Fiberglass" Or strMaterial.Contains("Steel") Then
                                ' Heritage fiberglass and steel doors get KDR with no lite-bar or
                                ' corner test. A corner section therefore gives "KDRCORNER".
                                strCalloutBase = "KDR"
                            ElseIf strWidth.Contains("Remod") And strHeight.Contains("Remod") Then
                                strCalloutBase = "SPW"
                            ElseIf bIsCornerSection Then
                                ' Only corner sections reach "XD", and they then end as
                                ' "XDCORNER".
                                strCalloutBase = "XD"
                            Else
                                strCalloutBase = "WXD"
                            End If
                        Case "Classic Series"
                            If strWidth.Contains("Remod") And strHeight.Contains("Remod") Then
                                strCalloutBase = "SPC"
                            Else
                                strCalloutBase = "CXD"
                            End If
                        ' Any VistaLuxe operation other than "Inswing" or "Outswing" leaves the
                        ' base empty, unless the corner rule below turns it into "CORNER".
                        Case "VistaLuxe Collection"
                            If strOperation = "Inswing" Then
                                strCalloutBase = "VLI"
                            ElseIf strOperation = "Outswing" Then
                                strCalloutBase = "VLX"
                            End If
                    End Select
                    ' A corner section gets "CORNER" and no size codes. This happens even when no
                    ' base was chosen, so a corner section in an unmatched series returns
                    ' "CORNER", not the not-found text.
                    If bIsCornerSection Then
                        strCalloutBase = strCalloutBase & "CORNER"
                    ElseIf strCalloutBase <> "" And bLiteBar Then
                        ' Sizes are added here in only two cases. VLI and VLX always get them.
                        ' Otherwise width and height must agree on "Remod" (both have it or
                        ' neither does), and the base must not be SPU, SPW, SPC, UXD, WXD or CXD,
                        ' unless the layout has exactly three panels wide. So a two-panel WXD
                        ' stays bare, but a three-panel WXD gets its width and height codes.
                        If strCalloutBase = "VLI" Or strCalloutBase = "VLX" Or (((strWidth.Contains("Remod") _
                        And strHeight.Contains("Remod")) Or (Not strWidth.Contains("Remod") And Not strHeight.Contains("Remod"))) _
                        And (Not (strCalloutBase = "SPU" Or strCalloutBase = "SPW" Or strCalloutBase = "SPC" Or strCalloutBase = "UXD" _
                        Or strCalloutBase = "WXD" Or strCalloutBase = "CXD") Or fltNumPanels = 3)) Then
                            ' After the sizes, a modular marker adds "M" before any "TRD". For
                            ' example, a three-panel inswing WXD door with a modular size gives
                            ' "WXD", the width code, the height code, "M", then "TRD".
                            strCalloutBase = strCalloutBase & PK_LookupAttribute(window, "281", "-", "-", strWidth)
                            strCalloutBase = strCalloutBase & PK_LookupAttribute(window, "281", "-", "-", strHeight)
                            'Adding an M to the get of the attribute mappings if height or width has Modular
                            If strWidth.Contains("Modular") Or strHeight.Contains("Modular") Then strCalloutBase = strCalloutBase & "M"
                        End If
                        ' This runs after the size codes, so "TRD" always ends the code, e.g.
                        ' "WXD" plus sizes plus "TRD". "XD" is tested on its own because "WXD"
                        ' does not start with "XD". The Ultra bases (SPU, UXD) are not in the list
                        ' and never get "TRD". It also applies when the sizes above were skipped,
                        ' giving e.g. "SPWTRD".
                        If (strCalloutBase.StartsWith("SPW") Or strCalloutBase.StartsWith("WXD") Or strCalloutBase.StartsWith("SPC") _
                        Or strCalloutBase.StartsWith("CXD") Or strCalloutBase.StartsWith("XD")) And strOperation = "Inswing" Then _
                        strCalloutBase = strCalloutBase & "TRD"
                    End If
                End If
            ' No vinyl or AllStat test here, and only Ultra and Heritage have codes.
            Case "Commercial Swinging Door"
                Select Case strCalloutSeries
                    Case "Ultra Series"
                        strCalloutBase = "UCD"
                    Case "Heritage Series"
                        strCalloutBase = "WCD"
                    Case Else
                        'Do nothing
                End Select
                ' A corner section gets "CORNER" and no sizes, and an empty base still becomes
                ' "CORNER". Sizes are otherwise added only when width and height agree on "Remod".
                If bIsCornerSection Then
                    ' For example, an Ultra corner section gives "UCDCORNER".
                    strCalloutBase = strCalloutBase & "CORNER"
                ElseIf strCalloutBase <> "" And bLiteBar And ((strWidth.Contains("Remod") _
                    And strHeight.Contains("Remod")) Or (Not strWidth.Contains("Remod") And Not strHeight.Contains("Remod"))) Then
                    ' For example, a remod Ultra door gives "UCD", the width code, the height
                    ' code, then "R".
                    strCalloutBase = strCalloutBase & PK_LookupAttribute(window, "281", "-", "-", strWidth)
                    strCalloutBase = strCalloutBase & PK_LookupAttribute(window, "281", "-", "-", strHeight)
                    ' The two suffixes are applied in this order, so a unit that is both Remod and
                    ' Modular ends in "RM".
                    If strWidth.Contains("Remod") And strHeight.Contains("Remod") Then strCalloutBase = strCalloutBase & "R"
                    If strWidth.Contains("Modular") Or strHeight.Contains("Modular") Then strCalloutBase = strCalloutBase & "M"
                End If
            ' AllStat codes come back bare, because the size block below sits inside the wood
            ' branch.
            Case "Swinging Door Transom"
                If bIsAllStat Then
                    If strOperation = "Inswing" Then
                        ' ARIT, ARXT and ARDT never get sizes.
                        strCalloutBase = "ARIT"
                    ElseIf strOperation = "Outswing" Then
                        strCalloutBase = "ARXT"
                    Else
                        ' Any operation other than inswing or outswing gets the "ARDT" code.
                        strCalloutBase = "ARDT"
                    End If
                ElseIf bIsVinyl Then
                    Select Case strCalloutSeries
                        Case "Latitude Series"
                            ' Rectangles pick VHDRT or its CUST code. Step-top and radius-corner
                            ' rectangles need lite bars. Anything else gets "VGCUST-HD".
                            If eWinType = WindowTypes.Rectangle Then
                                If bLiteBar Then
                                    strCalloutBase = "VHDRT"
                                Else
                                    strCalloutBase = "VHDRTCUST"
                                End If
                            ElseIf eWinType = WindowTypes.Step_Top_Rectangle And bLiteBar Then
                                strCalloutBase = "VHDRE"
                            ElseIf eWinType = WindowTypes.Rectangle_Radius_Corners And bLiteBar Then
                                strCalloutBase = "VHDRR"
                            Else
                                strCalloutBase = "VGCUST-HD"
                            End If
                    End Select
                    If strCalloutBase = "VHDRT" Or strCalloutBase = "VHDRE" _
                        Or strCalloutBase = "VHDRR" Then
                        strCalloutBase = strCalloutBase & PK_LookupAttribute(window, "281", "-", "-", strWidth)
                        ' Only rectangular Latitude door transoms get a height code.
                        If eWinType = WindowTypes.Rectangle Then strCalloutBase = strCalloutBase & PK_LookupAttribute(window, "281", "-", "-", strHeight)
                    End If
                Else
                    Select Case strCalloutSeries
                        Case "Ultra Series"
                            ' Rectangular "Sash Set" transoms take the remod code only when the
                            ' width contains "Remod" and lite bars apply. Otherwise an "Oversized"
                            ' unit gets UTR with no corner test, and the rest get UXDT.
                            If eWinType = WindowTypes.Rectangle And strFrameType = "Sash Set" Then
                                ' Only the width is tested for "Remod" here, unlike the door
                                ' cases, which test both sizes.
                                If strWidth.Contains("Remod") And bLiteBar Then
                                    strCalloutBase = "SPUT"
                                ElseIf strUnitType = "Oversized" Then
                                    strCalloutBase = "UTR"
                                Else
                                    strCalloutBase = "UXDT"
                                End If
                            ElseIf eWinType = WindowTypes.Hexagon And bLiteBar Then
                                ' Hexagons and trapezoids need lite bars for these codes. Without
                                ' them they fall to the corner or non-corner fallback.
                                If strWidth.Contains("Remod") Then
                                    strCalloutBase = "UEHS"
                                Else
                                    strCalloutBase = "UEHXD"
                                End If
                            ElseIf (eWinType = WindowTypes.Equal_Trapezoid Or eWinType = WindowTypes.Right_Trapezoid) And bLiteBar Then
                                If strWidth.Contains("Remod") Then
                                    strCalloutBase = "URTS"
                                Else
                                    strCalloutBase = "URTXD"
                                End If
                            ElseIf bIsCornerSection Then
                                strCalloutBase = "URT"
                            Else
                                strCalloutBase = "UTR"
                            End If
                        Case "Heritage Series"
                            If eWinType = WindowTypes.Rectangle And strFrameType = "Sash Set" Then
                                If strWidth.Contains("Remod") And bLiteBar Then
                                    strCalloutBase = "SPWT"
                                ElseIf strUnitType = "Oversized" Then
                                    strCalloutBase = "WTR"
                                Else
                                    strCalloutBase = "WXDT"
                                End If
                            ElseIf eWinType = WindowTypes.Hexagon And bLiteBar Then
                                If strWidth.Contains("Remod") Then
                                    strCalloutBase = "WEHS"
                                Else
                                    strCalloutBase = "WEHXD"
                                End If
                            ElseIf (eWinType = WindowTypes.Equal_Trapezoid Or eWinType = WindowTypes.Right_Trapezoid) And bLiteBar Then
                                If strWidth.Contains("Remod") Then
                                    strCalloutBase = "WRTS"
                                Else
                                    strCalloutBase = "WRTXD"
                                End If
                            ElseIf bIsCornerSection Then
                                strCalloutBase = "WRT"
                            Else
                                strCalloutBase = "WTR"
                            End If
                        Case "Classic Series"
                            If eWinType = WindowTypes.Rectangle And strFrameType = "Sash Set" Then
                                ' The Remod test uses only the width, and Classic transoms follow
                                ' the same rule as Ultra and Heritage.
                                If strWidth.Contains("Remod") And bLiteBar Then
                                    strCalloutBase = "SPCT"
                                ElseIf strUnitType = "Oversized" Then
                                    strCalloutBase = "CTR"
                                Else
                                    strCalloutBase = "CXDT"
                                End If
                            ElseIf eWinType = WindowTypes.Hexagon And bLiteBar Then
                                If strWidth.Contains("Remod") Then
                                    strCalloutBase = "CEHS"
                                Else
                                    strCalloutBase = "CEHXD"
                                End If
                            ElseIf (eWinType = WindowTypes.Equal_Trapezoid Or eWinType = WindowTypes.Right_Trapezoid) And bLiteBar Then
                                If strWidth.Contains("Remod") Then
                                    strCalloutBase = "CRTS"
                                Else
                                    strCalloutBase = "CRTXD"
                                End If
                            ElseIf bIsCornerSection Then
                                strCalloutBase = "CRT"
                            Else
                                strCalloutBase = "CTR"
                            End If
                        ' VistaLuxe has no shape test. Any operation other than "Inswing" or
                        ' "Outswing" gets VLDT.
                        Case "VistaLuxe Collection"
                            If strOperation = "Inswing" Then
                                strCalloutBase = "VLIT"
                            ElseIf strOperation = "Outswing" Then
                                strCalloutBase = "VLXT"
                            Else
                                strCalloutBase = "VLDT"
                            End If
                    End Select
                    ' With lite bars, every non-empty wood base gets a width code, including the
                    ' RT and TR fallbacks.
                    If strCalloutBase <> "" And bLiteBar Then
                        strCalloutBase = strCalloutBase & PK_LookupAttribute(window, "281", "-", "-", strWidth)
                        ' VistaLuxe door transoms always get a height code, whatever their shape.
                        ' Other series add height only for rectangles. "M" is appended last for
                        ' modular sizes.
                        If eWinType = WindowTypes.Rectangle Or strCalloutBase = "VLIT" Or strCalloutBase = "VLXT" Or strCalloutBase = "VLDT" Then strCalloutBase = strCalloutBase & PK_LookupAttribute(window, "281", "-", "-", strHeight)
                        If strWidth.Contains("Modular") Or strHeight.Contains("Modular") Then strCalloutBase = strCalloutBase & "M"
                    End If
                End If
            ' Vinyl doors pick a code by series and panel count. Wood doors need a matching
            ' configuration label or the VistaLuxe series. A " (Viewport)" label picks the K
            ' bases.
            Case "Sliding Door"
                'Not available in door orientation, commercial, or commercial swing door bay
                If bIsVinyl Then
                    If bIsTCQ Then
                    Else
                        Select Case strCalloutSeries
                            Case "Latitude Series"
                                ' With lite bars, a one-panel Latitude door gets "VSDRF" and
                                ' sizes. Two or more panels, or no panel question, get "VSDR".
                                If bLiteBar Then
                                    ' A panel count of exactly 1 selects the F code. A missing
                                    ' layout question leaves 0, which takes the multi-panel code.
                                    If fltNumPanels = 1 Then
                                        strCalloutBase = "VSDRF"
                                    Else
                                        strCalloutBase = "VSDR"
                                    End If
                                Else
                                    If fltNumPanels = 1 Then
                                        strCalloutBase = "VSDRFCUST"
                                    Else
                                        strCalloutBase = "VSDRCUST"
                                    End If
                                End If
                            Case "Windquest Series"
                                If bLiteBar Then
                                    If fltNumPanels = 1 Then
                                        strCalloutBase = "VKSDRF"
                                    Else
                                        strCalloutBase = "VKSDR"
                                    End If
                                Else
                                    If fltNumPanels = 1 Then
                                        strCalloutBase = "VKSDRFCUST"
                                    Else
                                        strCalloutBase = "VKSDRCUST"
                                    End If
                                End If
                            ' Teutonic ignores the panel count.
                            Case "Teutonic Series"
                                If bLiteBar Then
                                    strCalloutBase = "V4PD"
                                Else
                                    ' The Teutonic sliding door uses V4PD with lite bars, and
                                    ' without them the CUST code, which gets no sizes.
                                    strCalloutBase = "V4PDCUST"
                                End If
                        End Select
                        ' Only the lite-bar codes get sizes. The CUST codes come back bare.
                        If strCalloutBase = "VSDRF" Or strCalloutBase = "VSDR" _
                            Or strCalloutBase = "VKSDRF" Or strCalloutBase = "VKSDR" Or strCalloutBase = "V4PD" Then
                            strCalloutBase = strCalloutBase & PK_LookupAttribute(window, "281", "-", "-", strWidth)
                            strCalloutBase = strCalloutBase & PK_LookupAttribute(window, "281", "-", "-", strHeight)
                        End If
                    End If

                ElseIf strSash_P_R_Options = " (Garden-Aire)" Or strSash_P_R_Options = " (Complementary Forgent - Wood)" _
                    Or strCalloutSeries = "VistaLuxe Collection" Then
                    ' Each series picks a "4-" base for four panels with lite bars, a plain base
                    ' for any other count with lite bars, and a code with no sizes when there are
                    ' no lite bars.
                    Select Case strCalloutSeries
                        Case "Ultra Series"
                            ' Four panels with lite bars insert "4-", e.g. "GAU4-" followed by the
                            ' width and height codes.
                            If bLiteBar And fltNumPanels = 4 Then
                                strCalloutBase = "GAU4-"
                            ElseIf bLiteBar Then
                                strCalloutBase = "GAU"
                            Else
                                strCalloutBase = "UGA"
                            End If
                        Case "Heritage Series"
                            If bLiteBar And fltNumPanels = 4 Then
                                strCalloutBase = "GAW4-"
                            ElseIf bLiteBar Then
                                strCalloutBase = "GAW"
                            Else
                                strCalloutBase = "WGA"
                            End If
                        Case "Classic Series"
                            If bLiteBar And fltNumPanels = 4 Then
                                strCalloutBase = "GAC4-"
                            ElseIf bLiteBar Then
                                strCalloutBase = "GAC"
                            Else
                                strCalloutBase = "CGA"
                            End If
                        Case "VistaLuxe Collection"
                            ' VistaLuxe has no non-lite-bar code. Without lite bars VLSP is
                            ' returned with no sizes.
                            If bLiteBar And fltNumPanels = 4 Then
                                strCalloutBase = "VLSP4-"
                            Else
                                strCalloutBase = "VLSP"
                            End If
                    End Select
                    ' For example, a four-panel Ultra door with width "6-6 (Remod)" gives "GAU4-",
                    ' the width code, the height code, then "R".
                    If strCalloutBase <> "" And bLiteBar Then
                        strCalloutBase = strCalloutBase & PK_LookupAttribute(window, "281", "-", "-", strWidth)
                        strCalloutBase = strCalloutBase & PK_LookupAttribute(window, "281", "-", "-", strHeight)
                        ' Only these three remod widths add "R". "M" follows for modular sizes, so
                        ' both together give "RM".
                        If strWidth = "3-6 (Remod)" Or strWidth = "6-6 (Remod)" Or strWidth = "10-0 (Remod)" Then strCalloutBase = strCalloutBase & "R"
                        If strWidth.Contains("Modular") Or strHeight.Contains("Modular") Then strCalloutBase = strCalloutBase & "M"
                    End If
                ElseIf strSash_P_R_Options = " (Viewport)" Then
                    ' Ultra has no Viewport code and ends as "Callout Not Found". VistaLuxe doors
                    ' are handled by the branch above.
                    Select Case strCalloutSeries
                        Case "Heritage Series"
                            ' Viewport doors reuse the KW and KC bases, with width and height
                            ' codes added when lite bars apply.
                            strCalloutBase = "KW"
                        Case "Classic Series"
                            strCalloutBase = "KC"
                    End Select
                    If strCalloutBase <> "" And bLiteBar Then
                        strCalloutBase = strCalloutBase & PK_LookupAttribute(window, "281", "-", "-", strWidth)
                        strCalloutBase = strCalloutBase & PK_LookupAttribute(window, "281", "-", "-", strHeight)
                    End If
                    'Do nothing for wood.  There is no standard entry for wood for sliding doors so far Timberline and Magnum are identical to garden-aire.
                End If
            ' Vinyl units pick a series code by shape. Wood units pick a TR, RT or shaped G code.
            Case "Sliding Door Transom"
                'Not available in door orientation, commercial, or commercial swing door bay
                If bIsVinyl Then
                    ' Vinyl transoms with bIsTCQ set get no code.
                    If bIsTCQ Then
                    Else
                        Select Case strCalloutSeries
                            Case "Latitude Series"
                                If eWinType = WindowTypes.Rectangle Then
                                    If bLiteBar Then
                                        strCalloutBase = "VSDRT"
                                    Else
                                        strCalloutBase = "VSDRTCUST"
                                    End If
                                ElseIf eWinType = WindowTypes.Rectangle_Radius_Top And bLiteBar And bIsTCQ Then
                                    strCalloutBase = "VSDRR"
                                ElseIf eWinType = WindowTypes.Octagon And bLiteBar And bIsTCQ Then
                                    strCalloutBase = "VSDRSG"
                                Else
                                    strCalloutBase = "VGCUST-SD"
                                End If
                            Case "Windquest Series"
                                If eWinType = WindowTypes.Rectangle Then
                                    If bLiteBar Then
                                        strCalloutBase = "VKT"
                                    Else
                                        strCalloutBase = "VKTCUST"
                                    End If
                                ElseIf eWinType = WindowTypes.Octagon_Cut_Corners And bLiteBar Then
                                    strCalloutBase = "VKGOCT"
                                ElseIf eWinType = WindowTypes.Rectangle_Radius_Top And bLiteBar And bIsTCQ Then
                                    strCalloutBase = "VKR"
                                ElseIf eWinType = WindowTypes.Trapezoid And bLiteBar And bIsTCQ Then
                                    strCalloutBase = "VKQ"
                                ElseIf eWinType = WindowTypes.Octagon And bLiteBar And bIsTCQ Then
                                    strCalloutBase = "VKSG"
                                Else
                                    strCalloutBase = "VKGCUST"
                                End If
                            ' Teutonic has no shape test.
                            Case "Teutonic Series"
                                If bLiteBar Then
                                    strCalloutBase = "V4PDST"
                                Else
                                    strCalloutBase = "V4PDSTCUST"
                                End If
                        End Select

                        If strCalloutBase = "VSDRT" Or strCalloutBase = "VSDDR" Or strCalloutBase = "VSDRSG" _
                            Or strCalloutBase = "V4PDST" Or strCalloutBase = "VKT" _
                            Or strCalloutBase = "VKGOCT" Or strCalloutBase = "VKR" Or strCalloutBase = "VKQ" Or strCalloutBase = "VKSG" Then
                            strCalloutBase = strCalloutBase & PK_LookupAttribute(window, "281", "-", "-", strWidth)
                            ' Rectangles and cut-corner octagons get a height code. Other shapes
                            ' get width only.
                            If eWinType = WindowTypes.Rectangle Or eWinType = WindowTypes.Octagon_Cut_Corners Then strCalloutBase = strCalloutBase & PK_LookupAttribute(window, "281", "-", "-", strHeight)
                        End If
                    End If

                Else
                    ' Wood rectangles get the plain transom code, so only non-rectangular shapes
                    ' reach the corner test.
                    Select Case strCalloutSeries
                        Case "Ultra Series"
                            ' Wood rectangles always use the plain transom code, never the corner
                            ' code.
                            If eWinType = WindowTypes.Rectangle Then
                                strCalloutBase = "UTR"
                            ElseIf eWinType = WindowTypes.Hexagon And bLiteBar Then
                                ' Hexagons and trapezoids need lite bars for their G codes.
                                ' Without them they use the corner fallback.
                                strCalloutBase = "UEHG"
                            ElseIf (eWinType = WindowTypes.Equal_Trapezoid Or eWinType = WindowTypes.Right_Trapezoid) And bLiteBar Then
                                strCalloutBase = "URTG"
                            Else
                                If bIsCornerSection Then
                                    strCalloutBase = "URT"
                                Else
                                    strCalloutBase = "UTR"
                                End If
                            End If
                        Case "Heritage Series"
                            If eWinType = WindowTypes.Rectangle Then
                                strCalloutBase = "WTR"
                            ElseIf eWinType = WindowTypes.Hexagon And bLiteBar Then
                                strCalloutBase = "WEHG"
                            ElseIf (eWinType = WindowTypes.Equal_Trapezoid Or eWinType = WindowTypes.Right_Trapezoid) And bLiteBar Then
                                strCalloutBase = "WRTG"
                            Else
                                If bIsCornerSection Then
                                    strCalloutBase = "WRT"
                                Else
                                    strCalloutBase = "WTR"
                                End If
                            End If
                        Case "Classic Series"
                            If eWinType = WindowTypes.Rectangle Then
                                strCalloutBase = "CTR"
                            ElseIf eWinType = WindowTypes.Hexagon And bLiteBar Then
                                strCalloutBase = "CEHG"
                            ElseIf (eWinType = WindowTypes.Equal_Trapezoid Or eWinType = WindowTypes.Right_Trapezoid) And bLiteBar Then
                                strCalloutBase = "CRTG"
                            Else
                                If bIsCornerSection Then
                                    strCalloutBase = "CRT"
                                Else
                                    strCalloutBase = "CTR"
                                End If
                            End If
                        ' VistaLuxe follows the same pattern with VL codes.
                        Case "VistaLuxe Collection"
                            If eWinType = WindowTypes.Rectangle Then
                                strCalloutBase = "VLTR"
                            ElseIf eWinType = WindowTypes.Hexagon And bLiteBar Then
                                strCalloutBase = "VLEHG"
                            ElseIf (eWinType = WindowTypes.Equal_Trapezoid Or eWinType = WindowTypes.Right_Trapezoid) And bLiteBar Then
                                strCalloutBase = "VLRTG"
                            Else
                                If bIsCornerSection Then
                                    strCalloutBase = "VLRT"
                                Else
                                    strCalloutBase = "VLTR"
                                End If
                            End If
                    End Select
                    ' Only rectangles add a height. "6-6 (Remod)" is the only width that adds "R".
                    ' "M" is appended last.
                    If strCalloutBase <> "" And bLiteBar Then
                        ' For example, an Ultra rectangle with width "6-6 (Remod)" gives "UTR",
                        ' the width code, the height code, then "R".
                        strCalloutBase = strCalloutBase & PK_LookupAttribute(window, "281", "-", "-", strWidth)
                        If eWinType = WindowTypes.Rectangle Then strCalloutBase = strCalloutBase & PK_LookupAttribute(window, "281", "-", "-", strHeight)
                        If strWidth = "6-6 (Remod)" Then strCalloutBase = strCalloutBase & "R"
                        If strWidth.Contains("Modular") Or strHeight.Contains("Modular") Then strCalloutBase = strCalloutBase & "M"
                    End If
                End If
            ' Only Ultra has a code, a fixed one with no sizes.
            Case "Lift and Slide Door"
                Select Case strCalloutSeries
                    Case "Ultra Series"
                        strCalloutBase = "TSDOOR"
                End Select
            ' No vinyl test here. Each series and product line picks a base, and only the lite-bar
            ' bases get sizes and a SASH or SASHPR suffix below.
            Case "Sash Kits"
                Select Case strCalloutSeries
                    Case "Ultra Series"
                        Select Case strMilenixProductLine
                            ' Magnum uses the "UMDH" base with lite bars, which becomes "UMDH",
                            ' the sizes, then "SASH".
                            Case "Magnum"
                                If bLiteBar Then
                                    strCalloutBase = "UMDH"
                                Else
                                    strCalloutBase = "UMDHSASH"
                                End If
                            Case "Majesta"
                                ' Majesta sash kits have one fixed code and get no size parts.
                                strCalloutBase = "UMJDHSASHPR"
                            Case Else
                                If bLiteBar Then
                                    strCalloutBase = "UDH"
                                Else
                                    strCalloutBase = "UDHSASHPR"
                                End If
                        End Select
                    Case "Heritage Series"
                        Select Case strMilenixProductLine
                            Case "Old World Classic"
                                ' Old World Classic sash kits have one fixed code and get no size
                                ' parts.
                                strCalloutBase = "OWDHSASHPR"
                            Case "Magnum"
                                If bLiteBar Then
                                    ' Heritage Magnum uses "MDH", which later ends in "SASH".
                                    strCalloutBase = "MDH"
                                Else
                                    strCalloutBase = "MDHSASH"
                                End If
                            Case "Majesta"
                                strCalloutBase = "MJDHSASHPR"
                            Case Else
                                If bLiteBar Then
                                    ' Plain Heritage and Classic both use the "DH" base, which
                                    ' ends in "SASHPR" below.
                                    strCalloutBase = "DH"
                                Else
                                    strCalloutBase = "DHSASHPR"
                                End If
                        End Select
                    Case "Classic Series"
                        If bLiteBar Then
                            strCalloutBase = "DH"
                        Else
                            strCalloutBase = "DHSASHPR"
                        End If
                End Select
                ' The non-lite-bar sash kit bases already end in SASH or SASHPR and get no sizes.
                ' Only the lite-bar bases are extended here.
                If bLiteBar Then
                    strCalloutBase = strCalloutBase & PK_LookupAttribute(window, "281", "-", "-", strWidth)
                    strCalloutBase = strCalloutBase & PK_LookupAttribute(window, "281", "-", "-", strHeight)
                    ' The suffix depends on the prefix of the base with sizes attached. "UDH" and
                    ' "DH" get "SASHPR", e.g. "DH" plus sizes plus "SASHPR". "UMDH" and "MDH" get
                    ' "SASH". "UMDH" does not start with "UDH", so the first test never catches
                    ' it.
                    If strCalloutBase.StartsWith("UDH") Or strCalloutBase.StartsWith("DH") Then
                        strCalloutBase = strCalloutBase & "SASHPR"
                    ElseIf strCalloutBase.StartsWith("UMDH") Or strCalloutBase.StartsWith("MDH") Then
                        strCalloutBase = strCalloutBase & "SASH"
                    End If
                End If
            ' Only Ultra has a code, fixed and without sizes.
            Case "Pocket Window"
                Select Case strCalloutSeries
                    Case "Ultra Series"
                        strCalloutBase = "UPDH"
                End Select
            ' Folding doors put the panel count between the base and the sizes.
            Case "Folding Door"
                Select Case strCalloutSeries
                    Case "Ultra Series"
                        strCalloutBase = "UFD"
                    Case "Heritage Series"
                        strCalloutBase = "WFD"
                    Case "VistaLuxe Collection"
                        strCalloutBase = "VLFD"
                End Select
                ' CStr of a whole-number Single gives digits with no decimal part, so 3 panels
                ' gives "3".
                If strCalloutBase <> "" And bLiteBar Then
                    ' The panel count goes in as text before the sizes, e.g. 3 panels gives
                    ' "UFD3-" followed by the width and height codes. With no layout question
                    ' fltNumPanels is 0, giving "UFD0-".
                    strCalloutBase = strCalloutBase & CStr(fltNumPanels) & "-"
                    strCalloutBase = strCalloutBase & PK_LookupAttribute(window, "281", "-", "-", strWidth)
                    strCalloutBase = strCalloutBase & PK_LookupAttribute(window, "281", "-", "-", strHeight)
                End If
            Case "Folding Window"
                Select Case strCalloutSeries
                    Case "Ultra Series"
                        strCalloutBase = "UFW"
                    Case "Heritage Series"
                        strCalloutBase = "WFW"
                    Case "VistaLuxe Collection"
                        strCalloutBase = "VLFW"
                End Select
                If strCalloutBase <> "" And bLiteBar Then
                    ' Same pattern as folding doors, e.g. 2 panels gives "WFW2-" followed by width
                    ' and height codes. A missing panel question gives "0-".
                    strCalloutBase = strCalloutBase & CStr(fltNumPanels) & "-"
                    strCalloutBase = strCalloutBase & PK_LookupAttribute(window, "281", "-", "-", strWidth)
                    strCalloutBase = strCalloutBase & PK_LookupAttribute(window, "281", "-", "-", strHeight)
                End If
            ' AllStat multi-slide doors get "ARMS", and its panel count and sizes are added the
            ' same way as for the series codes.
            Case "Multi Slide Door"
                If bIsAllStat Then
                    strCalloutBase = "ARMS"
                Else
                    Select Case strCalloutSeries
                        Case "Ultra Series"
                            strCalloutBase = "UMS"
                        Case "VistaLuxe Collection"
                            strCalloutBase = "VLMS"
                    End Select
                End If
                ' A corner section gets "CORNER" and no panel count or sizes. This holds even when
                ' no series matched, giving plain "CORNER".
                If bIsCornerSection Then
                    strCalloutBase = strCalloutBase & "CORNER"
                ElseIf strCalloutBase <> "" And bLiteBar Then
                    ' Panel count, a dash, then width and height codes, e.g. "UMS4-" for four
                    ' panels. A missing panel question gives "0-".
                    strCalloutBase = strCalloutBase & CStr(fltNumPanels) & "-"
                    strCalloutBase = strCalloutBase & PK_LookupAttribute(window, "281", "-", "-", strWidth)
                    strCalloutBase = strCalloutBase & PK_LookupAttribute(window, "281", "-", "-", strHeight)
                End If
            ' Ultra and VistaLuxe pivot doors get sizes with lite bars and no suffix.
            Case "Pivot Door"
                Select Case strCalloutSeries
                    Case "Ultra Series"
                        strCalloutBase = "UPD"
                    Case "VistaLuxe Collection"
                        strCalloutBase = "VLPD"
                End Select
                If strCalloutBase <> "" And bLiteBar Then
                    strCalloutBase = strCalloutBase & PK_LookupAttribute(window, "281", "-", "-", strWidth)
                    strCalloutBase = strCalloutBase & PK_LookupAttribute(window, "281", "-", "-", strHeight)
                End If
            ' Only Latitude has a basement code. VBUCUST stays bare.
            Case "Basement"
                Select Case strCalloutSeries
                    Case "Latitude Series"
                        If bLiteBar Then
                            strCalloutBase = "VBU"
                        Else
                            strCalloutBase = "VBUCUST"
                        End If
                End Select
                If strCalloutBase = "VBU" Then
                    strCalloutBase = strCalloutBase & PK_LookupAttribute(window, "281", "-", "-", strWidth)
                    strCalloutBase = strCalloutBase & PK_LookupAttribute(window, "281", "-", "-", strHeight)
                End If
            ' The code depends on the panel count from the layout question.
            Case "Swinging Door"
                Select Case strCalloutSeries
                    Case "Advantage Series"
                        ' Only one or two panels give a code. Any other count, including the
                        ' default 0, gives "Callout Not Found".
                        If fltNumPanels = 1 Then
                            strCalloutBase = "INTSW"
                        ElseIf fltNumPanels = 2 Then
                            strCalloutBase = "INTPR"
                        End If
                    Case "Teutonic Series"
                        If fltNumPanels = 1 Then
                            strCalloutBase = "V4HDRCUST"
                        ElseIf fltNumPanels = 2 Then
                            strCalloutBase = "V4FDRCUST"
                        End If
                End Select
                ' The Teutonic CUST codes are not excluded here, so with lite bars they also get
                ' sizes, e.g. "V4HDRCUST", the width code, then the height code.
                If strCalloutBase <> "" And bLiteBar Then
                    strCalloutBase = strCalloutBase & PK_LookupAttribute(window, "281", "-", "-", strWidth)
                    strCalloutBase = strCalloutBase & PK_LookupAttribute(window, "281", "-", "-", strHeight)
                End If
            Case "Entrance Door"
                ' Only single-panel units get a code here, and the series is not checked. The
                ' Forgent 2.0 flag picks the F variant.
                If fltNumPanels = 1 Then
                    ' Neither entrance door code gets sizes.
                    If bIsForgent2_0 Then
                        strCalloutBase = "V4EDRFCUST"
                    Else
                        strCalloutBase = "V4EDRCUST"
                    End If
                End If
            ' The Advantage codes for by-pass, bifold and pocket doors and cased openings follow
            ' one pattern: a fixed base, plus sizes when lite bars apply.
            Case "By-Pass Door"
                Select Case strCalloutSeries
                    Case "Advantage Series"
                        strCalloutBase = "INTSL"
                End Select

                If strCalloutBase <> "" And bLiteBar Then
                    strCalloutBase = strCalloutBase & PK_LookupAttribute(window, "281", "-", "-", strWidth)
                    strCalloutBase = strCalloutBase & PK_LookupAttribute(window, "281", "-", "-", strHeight)
                End If
            Case "Bifold Door"
                Select Case strCalloutSeries
                    Case "Advantage Series"
                        strCalloutBase = "INTBF"
                End Select

                If strCalloutBase <> "" And bLiteBar Then
                    strCalloutBase = strCalloutBase & PK_LookupAttribute(window, "281", "-", "-", strWidth)
                    strCalloutBase = strCalloutBase & PK_LookupAttribute(window, "281", "-", "-", strHeight)
                End If
            Case "Pocket Door"
                Select Case strCalloutSeries
                    Case "Advantage Series"
                        strCalloutBase = "INTPK"
                End Select

                If strCalloutBase <> "" And bLiteBar Then
                    strCalloutBase = strCalloutBase & PK_LookupAttribute(window, "281", "-", "-", strWidth)
                    strCalloutBase = strCalloutBase & PK_LookupAttribute(window, "281", "-", "-", strHeight)
                End If
            Case "Cased Opening"
                Select Case strCalloutSeries
                    Case "Advantage Series"
                        strCalloutBase = "INTCO"
                End Select

                If strCalloutBase <> "" And bLiteBar Then
                    strCalloutBase = strCalloutBase & PK_LookupAttribute(window, "281", "-", "-", strWidth)
                    strCalloutBase = strCalloutBase & PK_LookupAttribute(window, "281", "-", "-", strHeight)
                End If
            ' Teutonic fixed units get one of two CUST codes chosen by shape, and neither gets
            ' sizes.
            Case "Fixed"
                Select Case strCalloutSeries
                    Case "Teutonic Series"
                        'This is all confusing, brcause Teutonic groups fixed units and picture windows the same, not with the rest of
                        'our products.
                        If eWinType = WindowTypes.Rectangle Then
                            strCalloutBase = "V4FCUST"
                        Else
                            strCalloutBase = "V4GCUST"
                        End If
                End Select
            ' Only Teutonic has a code, fixed and without sizes.
            Case "Tilt-Slide Door"
                Select Case strCalloutSeries
                    Case "Teutonic Series"
                        strCalloutBase = "V4SDRCUST"
                End Select
            Case "Direct Set", "Direct Set Corner Units"
                ' AllStat takes "ARDS" without sizes. Vinyl gets no code. Only VistaLuxe adds
                ' sizes and "-1".
                If bIsAllStat Then
                    strCalloutBase = "ARDS"
                ElseIf bIsVinyl Then
                    'Do nothing
                Else
                    Select Case strCalloutSeries
                        Case "VistaLuxe Collection"
                            strCalloutBase = "VLDS"
                    End Select
                End If
                ' For example "VLDS" becomes "VLDS", the width code, the height code, then "-1".
                If strCalloutBase = "VLDS" And bLiteBar Then
                    strCalloutBase = strCalloutBase & PK_LookupAttribute(window, "281", "-", "-", strWidth)
                    strCalloutBase = strCalloutBase & PK_LookupAttribute(window, "281", "-", "-", strHeight)
                    strCalloutBase = strCalloutBase & "-" & "1"
                End If
            ' These three items return fixed codes with no series, shape or size checks.
            Case "Other Milenix Item"
                strCalloutBase = "CUSTOM"
            Case "Other Milenix Part"
                strCalloutBase = "COMPONENT"
            Case "Lineal/Bulk Parts"
                strCalloutBase = "LINEAL/BULK"
        End Select
        ' The not-found text replaces an empty base or "n/a" in any letter case. It is the only
        ' fallback: partial codes such as a bare base or "CORNER" are returned as they are.
        If strCalloutBase = "" Or strCalloutBase.ToLower = "n/a" Then strCalloutBase = "Callout Not Found"
        Return strCalloutBase
    End Function
End Class
