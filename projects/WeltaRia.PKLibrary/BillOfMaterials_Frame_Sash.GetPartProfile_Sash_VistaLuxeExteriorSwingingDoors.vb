' Works out the wood or metal profile part number for one sash member or panel of an exterior
' swinging door. The door's configuration answers are read from oWindow, and lookup tables "202",
' "287" and "268" are queried through PK_LookupAttribute. The member's face width is taken from
' its Dimensions according to its SubUnitType. A nested decision then runs on the subunit name,
' sidelite operation, swing, lock layout, face width and panel thickness, and it fills a metal
' part and a wood part side by side. strReturn picks which one comes back, and every path that
' fills neither, or an unrecognised strReturn, ends in "9999".
Imports System
Imports WeltaRia
Imports WindowClassLibrary

Partial Public Class BillOfMaterials_Frame_Sash
    Inherits VSAPKLibrary

#Region " Sash Profile Kits "

#Region " Vista Luxe Exterior Swinging Doors "

    ''' <summary>
    ''' oWindow supplies the question answers, and oParentSlab supplies the slab name and the parent
    ''' window used by lookup "202". oSubunit is the member being resolved, and strReturn is
    ''' "WoodPart" or "MetalPart". Both parts are computed on every call, but only the requested one
    ''' is returned.
    ''' </summary>
    Private Function GetPartProfile_Sash_VistaLuxeExteriorSwingingDoors(ByVal oWindow As AWindow, ByVal oParentSlab As AWindow, ByVal oSubunit As AWindow, ByVal strReturn As String) As String

        ' Result holder; if it is still empty when the function reaches its end, "9999" is
        ' returned instead.
        Dim PK_Sash_Profile As String = ""

        Dim PK_Sash_Profile_Metal_Part As String
        ' Starts empty so that any branch which sets only the metal part still falls through to
        ' "9999" when the wood part is requested.
        Dim PK_Sash_Profile_Wood_Part As String = ""
        ' Filled from lookup "202" and read only by the inswing stile override further down.
        Dim PK_Sash_Kit_Assembly As String

        Dim Unit_Panel_Thickness As String
        Dim Unit_Panel_Profile As String
        Dim Unit_Panel_Groove As String
        Dim Unit_Operation As String
        Dim Unit_Hinging As String
        Dim Lookup_Hinging As String
        Dim Unit_Sidelite_Operation As String
        Dim Hardware_Door_Hardware As String
        Dim Performance As String
        Dim bIsTransom As Boolean
        Dim sashRailStileFaceFormatted As Single
        Dim sGlassThk As String
        Dim sGlassID As String
        Dim Hardware_Astragal As String
        Dim Hardware_Beveled_Panel_Edge As String
        Dim bIsPivot As Boolean
        Dim bIsCompProd As Boolean

        ' Starts as Nothing; VB string equality treats Nothing as equal to "", so an unset metal
        ' part still reaches the "9999" fallback.
        PK_Sash_Profile_Metal_Part = vbNullString

        ' Answers are matched below against exact literals such as "1 3/4""" (the doubled quote is
        ' the inch mark), so the back-end value must be that text exactly or no thickness case
        ' applies.
        Unit_Panel_Thickness = CSSharedFunctions.GetQuestionCurrentBackEndValue(
            oWindow,
            "Unit",
            "Panel Thickness",
            True, ""
        )

        Unit_Panel_Profile = CSSharedFunctions.GetQuestionCurrentBackEndValue(
            oWindow,
            "Unit",
            "Panel Profile",
            True, ""
        )

        Unit_Panel_Groove = CSSharedFunctions.GetQuestionCurrentBackEndValue(
            oWindow,
            "Unit",
            "Panel Groove",
            True, ""
        )

        ' Only "Inswing" and "Outswing" are tested later; any other swing value leaves the stile
        ' parts unset.
        Unit_Operation = CSSharedFunctions.GetQuestionCurrentBackEndValue(
            oWindow,
            "Unit",
            "Operation",
            True, ""
        )

        ' Used three ways: suffixed for lookup "202", classified directly into Active or
        ' Stationary, and joined with the slab name as a key for lookup "268".
        Unit_Hinging = CSSharedFunctions.GetQuestionCurrentBackEndValue(
            oWindow,
            "Unit",
            "Hinging",
            True, ""
        )

        ' The value "Fixed - Direct Set" sends head rails, sill rails and stiles to one shared
        ' 0.5-inch-face branch and bypasses all swing and lock logic.
        Unit_Sidelite_Operation = CSSharedFunctions.GetQuestionCurrentBackEndValue(
            oWindow,
            "Unit",
            "Sidelite Operation",
            True, ""
        )

        ' Searched only by substring, for "Multi-Point" and "w/ 2 Point Flush Bolt", so the
        ' surrounding text of the answer does not matter.
        Hardware_Door_Hardware = CSSharedFunctions.GetQuestionCurrentBackEndValue(
            oWindow,
            "Hardware-Accessories",
            "Door Hardware",
            True, ""
        )

        ' Checked only for the substring "High Performance", and only for outswing stiles with a
        ' multi-point lock.
        Performance = CSSharedFunctions.GetQuestionCurrentBackEndValue(
            oWindow,
            "Performance",
            "Performance",
            True, ""
        )

        ' Consulted only in the Sill Rail branch, where it takes precedence over the aluminum-sill
        ' test.
        bIsTransom = CSSharedFunctions.CC_IsSwingingDoorTransom(oWindow)
        sashRailStileFaceFormatted = CSSharedFunctions.GetSRPanelStickingWidth(oWindow)

        sGlassThk = CSSharedFunctions.GetQuestionCurrentBackEndValue(
            oWindow,
            "Glass",
            "Glass Thickness",
            True, ""
        )

        sGlassID = CSSharedFunctions.GetQuestionCurrentBackEndValue(
            oWindow,
            "Glass",
            "Glass",
            True, ""
        )

        ' Compared exactly with "No Astragal - 1/2"" Gap"; that value suppresses the lock-stile
        ' layout for Active and Inactive stiles.
        Hardware_Astragal = CSSharedFunctions.GetQuestionCurrentBackEndValue(
            oWindow,
            "Hardware-Accessories",
            "Astragal",
            True, ""
        )

        ' Only "Yes" matters; it replaces the wood part already chosen in the single-point stile
        ' branches.
        Hardware_Beveled_Panel_Edge = CSSharedFunctions.GetQuestionCurrentBackEndValue(
            oWindow,
            "Hardware-Accessories",
            "Beveled Panel Edge",
            True, ""
        )

        ' When true, the swing key sent to lookup "268" gains the suffix "-PivotDoor".
        bIsPivot = CSSharedFunctions.CC_IsPivotDoor(oWindow)
        ' Matters only when lookup "202" returns "SS" for an inswing stile.
        bIsCompProd = CSSharedFunctions.CC_IsComplementaryProducts(oWindow)

        ' An inswing unit with a fixed direct-set sidelite is treated as outswing from here on,
        ' which changes the key passed to lookup "202" and every later swing test.
        If Unit_Operation = "Inswing" And Unit_Sidelite_Operation = "Fixed - Direct Set" Then
            Unit_Operation = "Outswing"
        End If

        '-----------------------------------------------------------------------
        ' Get Sash-Hinging
        '-----------------------------------------------------------------------
        Lookup_Hinging = Unit_Hinging

        ' Builds the hinging key for lookup "202". For example, Hinging "L" with "Venting - Hinge
        ' Right" becomes "L-R"; any other sidelite operation leaves the value unchanged.
        Select Case Unit_Sidelite_Operation

            Case "Venting - Hinge Left"

                Lookup_Hinging = Lookup_Hinging & "-L"

            Case "Venting - Hinge Right"

                Lookup_Hinging = Lookup_Hinging & "-R"

        End Select

        ' The query runs on the slab's parent window rather than oWindow, keyed by the hinging
        ' key, the slab name and the possibly rewritten swing.
        PK_Sash_Kit_Assembly = CommonConstants.PK_LookupAttribute(oParentSlab.ParentWindow,
                                                                      "202",
                                                                      Lookup_Hinging,
                                                                      oParentSlab.SubUnitName,
                                                                      Unit_Operation)

        ' The sill answer comes from oWindow.ParentWrapping, not from oWindow itself; only its
        ' "Aluminum" prefix is tested, and only for inswing sill rails.
        Dim DoorSillFull As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow.ParentWrapping,
                                                                                        "Casing-Jambs-Trim",
                                                                                        "Door Sill",
                                                                                        True, "")


        ' Stays 0.0 when the subunit type is none of the four below or its face dimension is
        ' absent. No face test matches 0.0, so such a member gets no rail or stile part and ends
        ' in "9999".
        Dim sashRailStileFace_ As Single = 0.0
        ' The face dimension is chosen by SubUnitType, while the part tables below are chosen by
        ' SubUnitName; the two selections are independent.
        Select Case oSubunit.SubUnitType

            Case WeltaRia.SubUnitTypes.acIntermediateRail

                ' The Nothing check keeps a member without this dimension at the 0.0 default
                ' instead of reading .Value from a missing entry.
                If oSubunit.Dimensions("Intermediate Rail Face") IsNot Nothing Then
                    sashRailStileFace_ = oSubunit.Dimensions("Intermediate Rail Face").Value
                End If

            Case WeltaRia.SubUnitTypes.acIntermediateStile

                If oSubunit.Dimensions("Intermediate Stile Face") IsNot Nothing Then
                    sashRailStileFace_ = oSubunit.Dimensions("Intermediate Stile Face").Value
                End If

            Case WeltaRia.SubUnitTypes.acRail

                If oSubunit.Dimensions("Rail Face") IsNot Nothing Then
                    sashRailStileFace_ = oSubunit.Dimensions("Rail Face").Value
                End If

            Case WeltaRia.SubUnitTypes.acStile

                If oSubunit.Dimensions("Stile Face") IsNot Nothing Then
                    sashRailStileFace_ = oSubunit.Dimensions("Stile Face").Value
                End If

        End Select

        ' Subunit names that are not listed leave both parts unset, so either request returns
        ' "9999".
        Select Case oSubunit.SubUnitName

            Case "Head Rail"

                ' A fixed direct-set head rail recognises only a 0.5 face, which gives BU649 with
                ' wood part 6505 or 6507; the same block is repeated for sill rails and stiles.
                If Unit_Sidelite_Operation = "Fixed - Direct Set" Then

                    ' Face widths are Singles, so every width test here and below goes through
                    ' SinglesAreEqual instead of the = operator.
                    If CommonConstants.SinglesAreEqual(sashRailStileFace_, 0.5) Then

                        PK_Sash_Profile_Metal_Part = "BU649"

                        Select Case Unit_Panel_Thickness

                            Case "1 3/4""" : PK_Sash_Profile_Wood_Part = "6505"
                            Case "2 1/8""" : PK_Sash_Profile_Wood_Part = "6507"

                        End Select

                    End If

                Else

                    ' Venting or swinging head rails map a 2.375 face to BU650 and a 4.375 face to
                    ' BU651; any other width sets nothing.
                    If CommonConstants.SinglesAreEqual(sashRailStileFace_, 2.375) Then

                        PK_Sash_Profile_Metal_Part = "BU650"

                        Select Case Unit_Panel_Thickness

                            Case "1 3/4""" : PK_Sash_Profile_Wood_Part = "6514"
                            Case "2 1/8""" : PK_Sash_Profile_Wood_Part = "6522"
                            Case "2 1/4"""

                                ' For a 2 1/4" panel the wood part also depends on swing. Any
                                ' other swing leaves the wood part empty while BU650 is set, so
                                ' "MetalPart" returns BU650 and "WoodPart" returns "9999".
                                If Unit_Operation = "Inswing" Then

                                    PK_Sash_Profile_Wood_Part = "7584"

                                ElseIf Unit_Operation = "Outswing" Then

                                    PK_Sash_Profile_Wood_Part = "7592"

                                End If

                        End Select

                    ElseIf CommonConstants.SinglesAreEqual(sashRailStileFace_, 4.375) Then

                        PK_Sash_Profile_Metal_Part = "BU651"

                        Select Case Unit_Panel_Thickness

                            Case "1 3/4""" : PK_Sash_Profile_Wood_Part = "6526"
                            Case "2 1/8""" : PK_Sash_Profile_Wood_Part = "6528"
                            Case "2 1/4"""

                                If Unit_Operation = "Inswing" Then

                                    PK_Sash_Profile_Wood_Part = "7586"

                                ElseIf Unit_Operation = "Outswing" Then

                                    PK_Sash_Profile_Wood_Part = "7593"

                                End If

                            ' Of the two head-rail widths, only the 4.375 face offers a 2 3/4"
                            ' panel.
                            Case "2 3/4""" : PK_Sash_Profile_Wood_Part = "7536"

                        End Select

                    End If

                End If

            Case "Sill Rail"

                If Unit_Sidelite_Operation = "Fixed - Direct Set" Then

                    If CommonConstants.SinglesAreEqual(sashRailStileFace_, 0.5) Then

                        PK_Sash_Profile_Metal_Part = "BU649"

                        Select Case Unit_Panel_Thickness

                            Case "1 3/4""" : PK_Sash_Profile_Wood_Part = "6505"
                            Case "2 1/8""" : PK_Sash_Profile_Wood_Part = "6507"

                        End Select

                    End If

                Else

                    ' The sill-rail tests are ordered: transom first, then inswing over an
                    ' aluminum sill, then all remaining cases. A transom sill therefore ignores
                    ' the sill type, and for a 2 1/4" panel it uses the inswing parts 7584 or 7586
                    ' whatever the swing.
                    If bIsTransom Then

                        If CommonConstants.SinglesAreEqual(sashRailStileFace_, 2.375) Then

                            PK_Sash_Profile_Metal_Part = "BU650"

                            Select Case Unit_Panel_Thickness

                                Case "1 3/4""" : PK_Sash_Profile_Wood_Part = "6514"
                                Case "2 1/8""" : PK_Sash_Profile_Wood_Part = "6522"
                                Case "2 1/4""" : PK_Sash_Profile_Wood_Part = "7584"

                            End Select

                        ElseIf CommonConstants.SinglesAreEqual(sashRailStileFace_, 4.375) Then

                            PK_Sash_Profile_Metal_Part = "BU651"

                            Select Case Unit_Panel_Thickness

                                Case "1 3/4""" : PK_Sash_Profile_Wood_Part = "6526"
                                Case "2 1/8""" : PK_Sash_Profile_Wood_Part = "6528"
                                Case "2 1/4""" : PK_Sash_Profile_Wood_Part = "7586"

                            End Select

                        End If

                    ElseIf Unit_Operation = "Inswing" And DoorSillFull.StartsWith("Aluminum") Then

                        ' Inswing rails over an aluminum sill use the face widths 4.75, 4.8125,
                        ' 10.375 and 10.4375. These differ from the 4.375 and 10.0 of other sills,
                        ' and a width from the wrong set gives no part. Each width supports only
                        ' two thicknesses; for example, 4.75 with 2 1/8" sets BU651 but no wood
                        ' part.
                        If CommonConstants.SinglesAreEqual(sashRailStileFace_, 4.75) Then

                            PK_Sash_Profile_Metal_Part = "BU651"

                            Select Case Unit_Panel_Thickness

                                Case "1 3/4""" : PK_Sash_Profile_Wood_Part = "7582"
                                Case "2 1/4""" : PK_Sash_Profile_Wood_Part = "7588"

                            End Select

                        ElseIf CommonConstants.SinglesAreEqual(sashRailStileFace_, 4.8125) Then

                            PK_Sash_Profile_Metal_Part = "BU651"

                            Select Case Unit_Panel_Thickness

                                Case "1 3/4""" : PK_Sash_Profile_Wood_Part = "6536"
                                Case "2 1/8""" : PK_Sash_Profile_Wood_Part = "6537"

                            End Select

                        ElseIf CommonConstants.SinglesAreEqual(sashRailStileFace_, 10.375) Then

                            PK_Sash_Profile_Metal_Part = "BU652"
                            Select Case Unit_Panel_Thickness

                                Case "1 3/4""" : PK_Sash_Profile_Wood_Part = "7583"
                                Case "2 1/4""" : PK_Sash_Profile_Wood_Part = "7589"

                            End Select

                        ElseIf CommonConstants.SinglesAreEqual(sashRailStileFace_, 10.4375) Then

                            PK_Sash_Profile_Metal_Part = "BU652"
                            Select Case Unit_Panel_Thickness

                                Case "1 3/4""" : PK_Sash_Profile_Wood_Part = "6538"
                                Case "2 1/8""" : PK_Sash_Profile_Wood_Part = "6539"

                            End Select

                        End If

                    Else

                        ' This branch covers outswing rails and inswing rails over a non-aluminum
                        ' sill: a 4.375 face gives BU651 and a 10.0 face gives BU652.
                        If CommonConstants.SinglesAreEqual(sashRailStileFace_, 4.375) Then

                            PK_Sash_Profile_Metal_Part = "BU651"

                            Select Case Unit_Panel_Thickness

                                Case "1 3/4""" : PK_Sash_Profile_Wood_Part = "6532"
                                Case "2 1/8""" : PK_Sash_Profile_Wood_Part = "6533"
                                Case "2 1/4""" : PK_Sash_Profile_Wood_Part = "7590"
                                Case "2 3/4""" : PK_Sash_Profile_Wood_Part = "7537"

                            End Select

                        ElseIf CommonConstants.SinglesAreEqual(sashRailStileFace_, 10.0) Then

                            PK_Sash_Profile_Metal_Part = "BU652"

                            Select Case Unit_Panel_Thickness

                                Case "1 3/4""" : PK_Sash_Profile_Wood_Part = "6534"
                                Case "2 1/8""" : PK_Sash_Profile_Wood_Part = "6535"
                                Case "2 1/4""" : PK_Sash_Profile_Wood_Part = "7591"
                                Case "2 3/4""" : PK_Sash_Profile_Wood_Part = "7566"

                            End Select

                        End If

                    End If

                End If

            ' Both stiles share this logic; whether a stile is the lock stile comes from lookup
            ' "268", which receives oSubunit.SubUnitName.
            Case "Left Stile", "Right Stile"

                If Unit_Sidelite_Operation = "Fixed - Direct Set" Then

                    If CommonConstants.SinglesAreEqual(sashRailStileFace_, 0.5) Then

                        PK_Sash_Profile_Metal_Part = "BU649"

                        Select Case Unit_Panel_Thickness

                            Case "1 3/4""" : PK_Sash_Profile_Wood_Part = "6505"
                            Case "2 1/8""" : PK_Sash_Profile_Wood_Part = "6507"

                        End Select

                    End If

                Else

                    Dim sType As String = ""

                    ' Classifies the slab as Active or Stationary from the hinging code. Any other
                    ' code is classified by lookup "287", and that lookup is the only way to get
                    ' "Inactive", which the lock test below depends on.
                    Select Case Unit_Hinging

                        Case "L", "R"

                            sType = "Active"

                        Case "SDLT", "S"

                            sType = "Stationary"

                        Case Else

                            ' Strips "Slab" and the outer spaces from the slab name, so "Left
                            ' Slab" becomes "Left" before it is used as the lookup key.
                            Dim SubunitName_ As String = Trim(Replace(oParentSlab.SubUnitName, "Slab", ""))

                            sType = CommonConstants.PK_LookupAttribute(oWindow,
                                                                  "287",
                                                                  Unit_Hinging,
                                                                  SubunitName_,
                                                                  Unit_Operation)

                    End Select

                    ' An empty value means neither multi-point (MPT) nor single-point (SPT)
                    ' layout, which selects the plain fallback tables for each swing.
                    Dim sLook As String = ""

                    ' For example, "Outswing" on a pivot door becomes the key
                    ' "Outswing-PivotDoor".
                    Dim Lookup_Operation As String = Unit_Operation

                    If bIsPivot Then
                        Lookup_Operation += "-PivotDoor"
                    End If

                    ' Keyed by the swing, by hinging joined to the slab name (such as "L-Left
                    ' Slab"), and by the stile name; only the result "Lock Stile" is acted on.
                    Dim sHingeType As String = CommonConstants.PK_LookupAttribute(oWindow,
                                                                  "268",
                                                                  Lookup_Operation,
                                                                  Unit_Hinging & "-" & oParentSlab.SubUnitName,
                                                                  oSubunit.SubUnitName)

                    ' String.Contains is an ordinal, case-sensitive match, so the hardware text
                    ' must carry this exact capitalisation.
                    Dim bIsMultiPointLock As Boolean = Hardware_Door_Hardware.Contains("Multi-Point")

                    Dim bIsTwoPointLock As Boolean = Hardware_Door_Hardware.Contains("w/ 2 Point Flush Bolt")

                    ' On a lock stile, an Active or Inactive slab with the half-inch astragal gap
                    ' gets no layout. Otherwise MPT applies to an Active slab with multi-point
                    ' hardware, or an Inactive one without the 2-point flush bolt. Every other
                    ' lock stile gets SPT; for example, a Stationary slab with multi-point
                    ' hardware gets SPT because it is neither Active nor Inactive.
                    If sHingeType = "Lock Stile" Then

                        If Not ((sType = "Active" Or sType = "Inactive") And Hardware_Astragal = "No Astragal - 1/2"" Gap") Then

                            If bIsMultiPointLock And (sType = "Active" Or (sType = "Inactive" And bIsTwoPointLock = False)) Then
                                sLook = "MPT"
                            Else
                                sLook = "SPT"
                            End If

                        End If

                    End If

                    ' For inswing, a kit value of "S", "SDLT" or empty (including an empty lookup
                    ' result), or "SS" with complementary products, forces SPT. This overrides the
                    ' hinge-type and astragal checks above, so even a non-lock stile takes the
                    ' single-point tables.
                    If Unit_Operation = "Inswing" _
                        And ((PK_Sash_Kit_Assembly = "S" Or PK_Sash_Kit_Assembly = "SDLT" Or PK_Sash_Kit_Assembly = "") _
                        Or (PK_Sash_Kit_Assembly = "SS" And bIsCompProd)) Then
                        sLook = "SPT"
                    End If

                    ' Inswing MPT and SPT stiles use the faces 2.4375 and 4.4375, each 1/16" wider
                    ' than the 2.375 and 4.375 of the plain inswing table; a 4.375 face here
                    ' supplies only the 2 3/4" part.
                    If Unit_Operation = "Inswing" Then

                        If sLook = "MPT" Then

                            If CommonConstants.SinglesAreEqual(sashRailStileFace_, 2.4375) Then

                                PK_Sash_Profile_Metal_Part = "BU650"

                                Select Case Unit_Panel_Thickness

                                    Case "1 3/4""" : PK_Sash_Profile_Wood_Part = "6524"
                                    Case "2 1/8""" : PK_Sash_Profile_Wood_Part = "6525"
                                    Case "2 1/4""" : PK_Sash_Profile_Wood_Part = "7585"
                                End Select

                            ElseIf CommonConstants.SinglesAreEqual(sashRailStileFace_, 4.4375) Then

                                PK_Sash_Profile_Metal_Part = "BU651"

                                Select Case Unit_Panel_Thickness

                                    Case "1 3/4""" : PK_Sash_Profile_Wood_Part = "6530"
                                    Case "2 1/8""" : PK_Sash_Profile_Wood_Part = "6531"
                                    Case "2 1/4""" : PK_Sash_Profile_Wood_Part = "7587"
                                    Case "2 3/4""" : PK_Sash_Profile_Wood_Part = "7535"

                                End Select

                            ElseIf CommonConstants.SinglesAreEqual(sashRailStileFace_, 4.375) Then

                                PK_Sash_Profile_Metal_Part = "BU651"

                                Select Case Unit_Panel_Thickness

                                    ' At the 4.375 face only a 2 3/4" panel gets a wood part;
                                    ' other thicknesses set BU651 and leave the wood part empty.
                                    Case "2 3/4""" : PK_Sash_Profile_Wood_Part = "7535"

                                End Select

                            End If

                        ElseIf sLook = "SPT" Then

                            If CommonConstants.SinglesAreEqual(sashRailStileFace_, 2.4375) Then

                                PK_Sash_Profile_Metal_Part = "BU650"

                                Select Case Unit_Panel_Thickness

                                    Case "1 3/4""" : PK_Sash_Profile_Wood_Part = "6521"
                                    Case "2 1/8""" : PK_Sash_Profile_Wood_Part = "6523"
                                    Case "2 1/4""" : PK_Sash_Profile_Wood_Part = "7596"

                                End Select

                                ' The beveled-edge table replaces the wood part picked just above.
                                ' Thicknesses it does not list keep the earlier value, and at this
                                ' face it is the only source of a 2 3/4" part.
                                If Hardware_Beveled_Panel_Edge = "Yes" Then

                                    Select Case Unit_Panel_Thickness

                                        Case "1 3/4""" : PK_Sash_Profile_Wood_Part = "6983"
                                        Case "2 1/8""" : PK_Sash_Profile_Wood_Part = "6984"
                                        Case "2 1/4""" : PK_Sash_Profile_Wood_Part = "7599"
                                        Case "2 3/4""" : PK_Sash_Profile_Wood_Part = "7536"

                                    End Select

                                End If

                            ElseIf CommonConstants.SinglesAreEqual(sashRailStileFace_, 4.4375) Then

                                PK_Sash_Profile_Metal_Part = "BU651"

                                Select Case Unit_Panel_Thickness

                                    Case "1 3/4""" : PK_Sash_Profile_Wood_Part = "6527"
                                    Case "2 1/8""" : PK_Sash_Profile_Wood_Part = "6529"
                                    Case "2 1/4""" : PK_Sash_Profile_Wood_Part = "7597"
                                    Case "2 3/4""" : PK_Sash_Profile_Wood_Part = "7536"
                                End Select

                                ' This bevel table has no 2 3/4" entry, so that thickness keeps
                                ' 7536 from the table just above.
                                If Hardware_Beveled_Panel_Edge = "Yes" Then

                                    Select Case Unit_Panel_Thickness

                                        Case "1 3/4""" : PK_Sash_Profile_Wood_Part = "6940"
                                        Case "2 1/8""" : PK_Sash_Profile_Wood_Part = "6941"
                                        Case "2 1/4""" : PK_Sash_Profile_Wood_Part = "7598"

                                    End Select

                                End If

                            ElseIf CommonConstants.SinglesAreEqual(sashRailStileFace_, 4.375) Then

                                PK_Sash_Profile_Metal_Part = "BU651"

                                Select Case Unit_Panel_Thickness

                                    Case "2 3/4""" : PK_Sash_Profile_Wood_Part = "7536"

                                End Select

                            End If

                        Else

                            ' Inswing stiles without a lock layout use the same widths and parts
                            ' as the venting head rail. The exception is a 2 1/4" panel, which is
                            ' fixed at 7584/7586 here because the swing is already known to be
                            ' inswing.
                            If CommonConstants.SinglesAreEqual(sashRailStileFace_, 2.375) Then

                                PK_Sash_Profile_Metal_Part = "BU650"

                                Select Case Unit_Panel_Thickness

                                    Case "1 3/4""" : PK_Sash_Profile_Wood_Part = "6514"
                                    Case "2 1/8""" : PK_Sash_Profile_Wood_Part = "6522"
                                    Case "2 1/4""" : PK_Sash_Profile_Wood_Part = "7584"

                                End Select

                            ElseIf CommonConstants.SinglesAreEqual(sashRailStileFace_, 4.375) Then

                                PK_Sash_Profile_Metal_Part = "BU651"

                                Select Case Unit_Panel_Thickness

                                    Case "1 3/4""" : PK_Sash_Profile_Wood_Part = "6526"
                                    Case "2 1/8""" : PK_Sash_Profile_Wood_Part = "6528"
                                    Case "2 1/4""" : PK_Sash_Profile_Wood_Part = "7586"
                                    Case "2 3/4""" : PK_Sash_Profile_Wood_Part = "7536"

                                End Select

                            End If

                        End If

                    ElseIf Unit_Operation = "Outswing" Then

                        ' High-performance MPT must be tested before plain MPT because both have
                        ' sLook "MPT"; swapping the order would make this branch unreachable. Only
                        ' the 1 3/4" and 2 1/8" parts differ between the two branches.
                        If sLook = "MPT" And Performance.Contains("High Performance") Then

                            If CommonConstants.SinglesAreEqual(sashRailStileFace_, 2.375) Then

                                PK_Sash_Profile_Metal_Part = "BU650"

                                Select Case Unit_Panel_Thickness

                                    Case "1 3/4""" : PK_Sash_Profile_Wood_Part = "6544"
                                    Case "2 1/8""" : PK_Sash_Profile_Wood_Part = "6545"
                                    Case "2 1/4""" : PK_Sash_Profile_Wood_Part = "7594"

                                End Select

                            ElseIf CommonConstants.SinglesAreEqual(sashRailStileFace_, 4.375) Then

                                PK_Sash_Profile_Metal_Part = "BU651"

                                Select Case Unit_Panel_Thickness

                                    Case "1 3/4""" : PK_Sash_Profile_Wood_Part = "6550"
                                    Case "2 1/8""" : PK_Sash_Profile_Wood_Part = "6551"
                                    Case "2 1/4""" : PK_Sash_Profile_Wood_Part = "7595"
                                    Case "2 3/4""" : PK_Sash_Profile_Wood_Part = "7535"

                                End Select

                            End If

                        ElseIf sLook = "MPT" Then

                            If CommonConstants.SinglesAreEqual(sashRailStileFace_, 2.375) Then

                                PK_Sash_Profile_Metal_Part = "BU650"

                                Select Case Unit_Panel_Thickness

                                    Case "1 3/4""" : PK_Sash_Profile_Wood_Part = "6542"
                                    Case "2 1/8""" : PK_Sash_Profile_Wood_Part = "6543"
                                    Case "2 1/4""" : PK_Sash_Profile_Wood_Part = "7594"

                                End Select

                            ElseIf CommonConstants.SinglesAreEqual(sashRailStileFace_, 4.375) Then

                                PK_Sash_Profile_Metal_Part = "BU651"

                                Select Case Unit_Panel_Thickness

                                    Case "1 3/4""" : PK_Sash_Profile_Wood_Part = "6548"
                                    Case "2 1/8""" : PK_Sash_Profile_Wood_Part = "6549"
                                    Case "2 1/4""" : PK_Sash_Profile_Wood_Part = "7595"
                                    Case "2 3/4""" : PK_Sash_Profile_Wood_Part = "7535"

                                End Select

                            End If

                        ElseIf sLook = "SPT" Then

                            ' Outswing single-point stiles use the 2.375 and 4.375 faces, and each
                            ' face has its own beveled-edge override, which replaces the wood part
                            ' set just above.
                            If CommonConstants.SinglesAreEqual(sashRailStileFace_, 2.375) Then

                                PK_Sash_Profile_Metal_Part = "BU650"

                                Select Case Unit_Panel_Thickness

                                    Case "1 3/4""" : PK_Sash_Profile_Wood_Part = "6540"
                                    Case "2 1/8""" : PK_Sash_Profile_Wood_Part = "6541"
                                    Case "2 1/4""" : PK_Sash_Profile_Wood_Part = "7596"

                                End Select

                                If Hardware_Beveled_Panel_Edge = "Yes" Then

                                    Select Case Unit_Panel_Thickness

                                        Case "1 3/4""" : PK_Sash_Profile_Wood_Part = "7600"
                                        Case "2 1/8""" : PK_Sash_Profile_Wood_Part = "6985"
                                        Case "2 1/4""" : PK_Sash_Profile_Wood_Part = "7602"

                                    End Select

                                End If

                            ElseIf CommonConstants.SinglesAreEqual(sashRailStileFace_, 4.375) Then

                                PK_Sash_Profile_Metal_Part = "BU651"

                                Select Case Unit_Panel_Thickness

                                    Case "1 3/4""" : PK_Sash_Profile_Wood_Part = "6546"
                                    Case "2 1/8""" : PK_Sash_Profile_Wood_Part = "6547"
                                    Case "2 1/4""" : PK_Sash_Profile_Wood_Part = "7597"
                                    Case "2 3/4""" : PK_Sash_Profile_Wood_Part = "7536"

                                End Select

                                If Hardware_Beveled_Panel_Edge = "Yes" Then

                                    Select Case Unit_Panel_Thickness

                                        Case "1 3/4""" : PK_Sash_Profile_Wood_Part = "7601"
                                        Case "2 1/8""" : PK_Sash_Profile_Wood_Part = "6986"
                                        Case "2 1/4""" : PK_Sash_Profile_Wood_Part = "7603"

                                    End Select

                                End If

                            End If

                        Else

                            ' Outswing stiles without a lock layout match the outswing head-rail
                            ' parts, including 7592/7593 for 2 1/4" panels.
                            If CommonConstants.SinglesAreEqual(sashRailStileFace_, 2.375) Then

                                PK_Sash_Profile_Metal_Part = "BU650"

                                Select Case Unit_Panel_Thickness

                                    Case "1 3/4""" : PK_Sash_Profile_Wood_Part = "6514"
                                    Case "2 1/8""" : PK_Sash_Profile_Wood_Part = "6522"
                                    Case "2 1/4""" : PK_Sash_Profile_Wood_Part = "7592"

                                End Select

                            ElseIf CommonConstants.SinglesAreEqual(sashRailStileFace_, 4.375) Then

                                PK_Sash_Profile_Metal_Part = "BU651"

                                Select Case Unit_Panel_Thickness

                                    Case "1 3/4""" : PK_Sash_Profile_Wood_Part = "6526"
                                    Case "2 1/8""" : PK_Sash_Profile_Wood_Part = "6528"
                                    Case "2 1/4""" : PK_Sash_Profile_Wood_Part = "7593"
                                    Case "2 3/4""" : PK_Sash_Profile_Wood_Part = "7536"

                                End Select

                            End If

                        End If

                    End If

                End If

            ' Intermediate members are matched by name only up to the listed numbers. A 1.75 face
            ' gives BU667 and a 3.75 face gives BU674, and the 3.75 face has no 2 3/4" wood part.
            Case "Intermediate Rail 1", "Intermediate Rail 2", "Intermediate Rail 3", "Intermediate Stile 1", "Intermediate Stile 2", "Intermediate Stile 3", "Intermediate Stile 4"
                'Check Rail/Stile Face
                If CommonConstants.SinglesAreEqual(sashRailStileFace_, 1.75) Then

                    PK_Sash_Profile_Metal_Part = "BU667"

                    Select Case Unit_Panel_Thickness

                        Case "1 3/4""" : PK_Sash_Profile_Wood_Part = "6552"
                        Case "2 1/8""" : PK_Sash_Profile_Wood_Part = "6553"
                        Case "2 1/4""" : PK_Sash_Profile_Wood_Part = "6687"
                        Case "2 3/4""" : PK_Sash_Profile_Wood_Part = "7545"

                    End Select

                ElseIf CommonConstants.SinglesAreEqual(sashRailStileFace_, 3.75) Then

                    PK_Sash_Profile_Metal_Part = "BU674"

                    Select Case Unit_Panel_Thickness

                        Case "1 3/4""" : PK_Sash_Profile_Wood_Part = "6554"
                        Case "2 1/8""" : PK_Sash_Profile_Wood_Part = "6555"
                        Case "2 1/4""" : PK_Sash_Profile_Wood_Part = "6688"

                    End Select

                End If

            ' Every wood panel gets metal part BUAPP whatever its face width, so "MetalPart" never
            ' falls back to "9999" here.
            Case "Wood Panel"
                'Panel Profile
                PK_Sash_Profile_Metal_Part = "BUAPP"

                ' Any profile containing "Raised" qualifies. A 2 1/4" raised panel matches no case
                ' and returns "9999" for its wood part.
                If Unit_Panel_Profile.Contains("Raised") Then

                    Select Case Unit_Panel_Thickness

                        Case "1 3/4""" : PK_Sash_Profile_Wood_Part = "6982"
                        Case "2 1/8""", "2 3/4""" : PK_Sash_Profile_Wood_Part = "6981"

                    End Select

                ElseIf Unit_Panel_Profile = "Flat" Then

                    ' The flat profile must match exactly. Any groove answer other than "No
                    ' Grooves" takes the grooved part, for example 6980 rather than 6979 for 2
                    ' 1/8" and 2 3/4" panels.
                    If Unit_Panel_Thickness = "2 1/8""" Or Unit_Panel_Thickness = "2 3/4""" Then
                        'Check Panel Groove
                        If Unit_Panel_Groove = "No Grooves" Then

                            PK_Sash_Profile_Wood_Part = "6979"

                        Else

                            PK_Sash_Profile_Wood_Part = "6980"

                        End If

                    ElseIf Unit_Panel_Thickness = "1 3/4""" Then
                        'Check Panel Groove
                        If Unit_Panel_Groove = "No Grooves" Then

                            PK_Sash_Profile_Wood_Part = "6976"

                        Else

                            PK_Sash_Profile_Wood_Part = "6977"

                        End If

                    Else

                        ' Flat panels of any other thickness are set to "9999" explicitly, the
                        ' same value the final fallback would give; profiles that are neither
                        ' raised nor flat set no wood part at all.
                        PK_Sash_Profile_Wood_Part = "9999"

                    End If
                End If
        End Select

        ' Only the exact keys "WoodPart" and "MetalPart" copy a result; any other strReturn leaves
        ' the holder empty and yields "9999".
        Select Case strReturn

            Case "WoodPart"

                PK_Sash_Profile = PK_Sash_Profile_Wood_Part

            Case "MetalPart"

                PK_Sash_Profile = PK_Sash_Profile_Metal_Part

        End Select

        ' Because VB string equality treats Nothing as "", this catches both an empty wood part
        ' and a never-assigned metal part; for example, a stile whose face stayed 0.0 returns
        ' "9999" for either request.
        If PK_Sash_Profile = "" Then

            PK_Sash_Profile = "9999"

        End If

        Return PK_Sash_Profile

    End Function


#End Region

#End Region

End Class
