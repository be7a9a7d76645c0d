' Checks whether a bay or bow window uses one of a fixed set of frame widths, and in the size
' variant also a fixed set of heights; it also prices cut-to-length parts. Both Determine
' functions classify the window with the CC_Is helpers. They then read the unit and center frame
' widths and the deflection angle from the parent windowset, and run one branch per material and
' style that sets match flags. strWhichOne chooses the flag returned: "Bay" gives the bay flag,
' "Bow" gives the bow flag, and anything else gives False. The costing function adds a base lookup
' to a length-scaled lookup and rounds the sum.
Imports System.Data.SqlClient
Imports WeltaRia.Data
Imports WeltaRia
Imports WeltaRia.PKScripting_Functions
Imports TormeVex
Imports System.Web.Script.Serialization
Partial Public Class CSSharedFunctions
    Inherits VSAPKLibrary


#Region " Custom Functions "

    ''' <summary>
    ''' Applies the same width rules as DetermineIfStandardWidthBayBow and adds a height rule to
    ''' every branch, so a unit must match on both width and height.
    ''' </summary>
    Private Shared Function DetermineIfStandardSizeBayBow(ByVal oWindow As Window, ByVal strWhichOne As String) As Boolean

        ' Windows that are not bow or bay return here, before any parent windowset dimension is
        ' read.
        If CC_IsBowBay(oWindow) = False Then
            Return False
        End If

        ' These flags choose at most one branch of the ElseIf chain below. Non-vinyl double and
        ' single hung bays are handled by the separate If after the chain.
        Dim bCasementBay As Boolean = CC_IsCasementBay(oWindow)
        Dim bCasementBow As Boolean = CC_IsCasementBow(oWindow)
        Dim bDoubleHungBay As Boolean = CC_IsDoubleHungBay(oWindow)
        Dim bSingleHungBay As Boolean = CC_IsSingleHungBay(oWindow)
        Dim bVinyl As Boolean = CC_IsVinyl(oWindow)

        ' All flags start False, so a window that fits no branch, or matches nothing in its
        ' branch, returns False for both "Bay" and "Bow".
        Dim bIndSWBow As Boolean = False
        Dim bIndSWBay As Boolean = False
        Dim bCntrSWBay As Boolean = False
        Dim bSizeMatch As Boolean = False
        Dim bSizeMatch2net As Boolean = False

        Dim oCWDim As Dimension = Nothing
        Dim oCHDim As Dimension = Nothing

        Dim strCW As String = ""
        Dim strCH As String = ""
        Dim strCntrPict As String = ""
        Dim sWidth As Single
        Dim sHeight As Single
        Dim strAngle As String
        Dim sIndSWBayBow As Single
        Dim sSmlBowSWBay As Single
        Dim sCntrSWBay As Single

        ' An answer of "Yes" makes several branches also require a matching center frame width.
        strCntrPict = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Center Picture", True, "")
        ' Only the non-vinyl double and single hung rule uses the numeric window height; the other
        ' branches compare the call height name.
        sHeight = oWindow.Height()

        ' The angle is compared as text, so only the exact string "90" selects the right-angle
        ' widths.
        strAngle = oWindow.ParentWindowset.Dimensions("Angle Of Deflection").CurrentAnswer.ToString
        sIndSWBayBow = 0
        ' Casement bows take their unit width from the individual frame width; every other style
        ' uses the flanker width.
        If bCasementBow Then
            sIndSWBayBow = oWindow.ParentWindowset.Dimensions("Individual Frame Width").Value
        Else
            sIndSWBayBow = oWindow.ParentWindowset.Dimensions("Flanker Frame Width").Value
        End If

        ' The center width stays 0 for casement bows, so no center-width rule can match a bow.
        sCntrSWBay = 0
        If bCasementBow = False Then
            sCntrSWBay = oWindow.ParentWindowset.Dimensions("Center Frame Width").Value
        End If

        oCWDim = oWindow.Dimensions("Call Width")
        oCHDim = oWindow.Dimensions("Call Height")
        ' The call names are read only when both answers exist. If either is missing, both strings
        ' stay empty and every call-size comparison fails.
        If Not oCWDim.CurrentAnswer Is Nothing AndAlso Not oCHDim.CurrentAnswer Is Nothing Then
            strCW = oWindow.Dimensions("Call Width").CurrentAnswer.DisplayName
            strCH = oWindow.Dimensions("Call Height").CurrentAnswer.DisplayName
        End If

        ' Vinyl casement bay: the flanker must be 17.5 or 23.5, narrowed to 17.5 at "90"; with a
        ' center picture the center must be 47.5 or 71.5; the call height must be 3-0 through 5-0.
        If bVinyl = True And bCasementBay = True Then
            If strAngle <> "90" Then
                If sIndSWBayBow = 17.5 Or sIndSWBayBow = 23.5 Then bIndSWBow = True
            ElseIf strAngle = "90" Then
                If sIndSWBayBow = 17.5 Then bIndSWBow = True
            End If

            If strCntrPict = "Yes" And bVinyl = "True" And bCasementBay = True Then
                If sCntrSWBay = 47.5 Or sCntrSWBay = 71.5 Then bCntrSWBay = True
            End If

            If strCH = "3-0" Or strCH = "3-6" Or strCH = "4-0" Or strCH = "4-6" Or strCH = "5-0" Then bSizeMatch = True

            ' Without a center picture the center width is never checked; with one it must match
            ' as well.
            If strCntrPict <> "Yes" And bIndSWBow = True And bSizeMatch = True Then
                bIndSWBay = True
            ElseIf strCntrPict = "Yes" And bIndSWBow = True And bCntrSWBay = True And bSizeMatch = True Then
                bIndSWBay = True
            End If

        ElseIf bVinyl = True And bCasementBow = True Then
            ' Vinyl casement bows set only the bow flag.
            If sIndSWBayBow = 17.5 Or sIndSWBayBow = 23.5 Then bIndSWBow = True
            If strCH = "3-0" Or strCH = "3-6" Or strCH = "4-0" Or strCH = "4-6" Or strCH = "5-0" Then bSizeMatch = True

            If bIndSWBow = True And bSizeMatch = True Then
                bSizeMatch2net = True
            End If
        ElseIf bVinyl = True And (bDoubleHungBay = True Or bSingleHungBay = True) Then
            ' Vinyl hung bays need all three matches whatever the center-picture answer: flanker
            ' 17.5 or 23.5, center 47.5 or 59.5, and call height 4-6 or 5-0.
            If sIndSWBayBow = 17.5 Or sIndSWBayBow = 23.5 Then bIndSWBow = True
            If sCntrSWBay = 47.5 Or sCntrSWBay = 59.5 Then bCntrSWBay = True
            If strCH = "4-6" Or strCH = "5-0" Then bSizeMatch = True

            If bIndSWBow = True And bCntrSWBay = True And bSizeMatch = True Then
                bIndSWBay = True
            End If

        ElseIf bVinyl = False And bCasementBow = True Then
            ' Non-vinyl casement bows match on the call width name rather than a numeric width,
            ' and accept heights up to 6-0.
            If strCW = "1-8 (N-Series)" Or strCW = "2-0 (W-Series)" Then bIndSWBow = True
            If strCH = "3-0" Or strCH = "3-6" Or strCH = "4-0" Or strCH = "4-6" Or strCH = "5-0" Or strCH = "5-6" Or strCH = "6-0" Then bSizeMatch = True
            If bIndSWBow = True And bSizeMatch = True Then
                bSizeMatch2net = True
            End If
        ElseIf bVinyl = False And bCasementBay = True Then
            ' Example: 4 units, an angle other than "90", no center picture, flanker 24, center 48
            ' and call height "4-6" set all three flags, so "Bay" returns True. With 3 units the
            ' same 48 center fails.
            If strAngle <> "90" Then
                If sIndSWBayBow = 24 Then bIndSWBow = True
                If strCntrPict <> "Yes" And sCntrSWBay = 72 And oWindow.NumberOfUnits = 5 Then bCntrSWBay = True
                If strCntrPict <> "Yes" And sCntrSWBay = 48 And oWindow.NumberOfUnits = 4 Then bCntrSWBay = True
                If strCntrPict <> "Yes" And sCntrSWBay = 24 And oWindow.NumberOfUnits = 3 Then bCntrSWBay = True
            ElseIf strAngle = "90" Then
                ' At "90" the flanker must be 16, and without a center picture the center must be
                ' 24 for three, four or five units.
                If sIndSWBayBow = 16 Then bIndSWBow = True
                If strCntrPict <> "Yes" And sCntrSWBay = 24 And oWindow.NumberOfUnits = 4 Then bCntrSWBay = True
                If strCntrPict <> "Yes" And sCntrSWBay = 24 And oWindow.NumberOfUnits = 5 Then bCntrSWBay = True
                If strCntrPict <> "Yes" And sCntrSWBay = 24 And oWindow.NumberOfUnits = 3 Then bCntrSWBay = True
            End If

            ' With a center picture the center may be 48 or 72 at any angle and any unit count.
            If strCntrPict = "Yes" Then
                If sCntrSWBay = 48 Or sCntrSWBay = 72 Then bCntrSWBay = True
            End If

            If strCH = "3-0" Or strCH = "3-6" Or strCH = "4-0" Or strCH = "4-6" Or strCH = "5-0" Or strCH = "5-6" Or strCH = "6-0" Then bSizeMatch = True

            ' Both branches test the same three flags. The center-picture answer has already
            ' decided which rule could set bCntrSWBay.
            If strCntrPict <> "Yes" And bIndSWBow = True And bCntrSWBay = True And bSizeMatch = True Then
                bIndSWBay = True
            ElseIf strCntrPict = "Yes" And bIndSWBow = True And bCntrSWBay = True And bSizeMatch = True Then
                bIndSWBay = True
            End If

        End If

        ' This runs after the chain. Both result paths require a center picture of "Yes", so a
        ' non-vinyl hung bay without one always gets False.
        If bVinyl = False And (bDoubleHungBay = True Or bSingleHungBay = True) Then
            If sIndSWBayBow = 21.5 Or sIndSWBayBow = 25.5 Then bIndSWBow = True
            If strCntrPict = "Yes" Then
                If sCntrSWBay = 53.5 Or sCntrSWBay = 61.5 Then bCntrSWBay = True
            End If
            ' The window height must equal 52.4375 or 56.4375 exactly.
            If sHeight = 52.4375 Or sHeight = 56.4375 Then bSizeMatch = True

            ' This exact width combination is accepted at height 64.4375, even though that height
            ' never sets bSizeMatch.
            If strCntrPict = "Yes" And sIndSWBayBow = 25.5 And sCntrSWBay = 61.5 And sHeight = 64.4375 Then
                bIndSWBay = True
            ElseIf strCntrPict = "Yes" And bIndSWBow = True And bCntrSWBay = True And bSizeMatch = True Then
                bIndSWBay = True
            End If
        End If

        ' Any selector other than "Bay" or "Bow" returns False, whatever the flags hold.
        If strWhichOne = "Bay" Then
            Return bIndSWBay
        ElseIf strWhichOne = "Bow" Then
            Return bSizeMatch2net
        Else
            Return False
        End If

    End Function

    ''' <summary>
    ''' Width-only variant of the size check: it uses the same branches and width values but reads
    ''' no call height or window height.
    ''' </summary>
    Private Shared Function DetermineIfStandardWidthBayBow(ByVal oWindow As Window, ByVal strWhichOne As String) As Boolean

        If CC_IsBowBay(oWindow) = False Then
            Return False
        End If

        Dim bCasementBay As Boolean = CC_IsCasementBay(oWindow)
        Dim bCasementBow As Boolean = CC_IsCasementBow(oWindow)
        Dim bDoubleHungBay As Boolean = CC_IsDoubleHungBay(oWindow)
        Dim bSingleHungBay As Boolean = CC_IsSingleHungBay(oWindow)
        Dim bVinyl As Boolean = CC_IsVinyl(oWindow)

        Dim bIndSWBow As Boolean = False
        Dim bIndSWBay As Boolean = False
        Dim bCntrSWBay As Boolean = False
        Dim bSizeMatch As Boolean = False
        Dim bSizeMatch2net As Boolean = False

        Dim oCWDim As Dimension = Nothing

        Dim strCW As String = ""
        Dim strCntrPict As String = ""
        Dim sIndSWBayBow As Single
        Dim sSmlBowSWBay As Single
        Dim sCntrSWBay As Single
        Dim strAngle As String

        strCntrPict = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Center Picture", True, "")
        strAngle = oWindow.ParentWindowset.Dimensions("Angle Of Deflection").CurrentAnswer.ToString
        ' sSmlBowSWBay holds the individual or flanker width here, in the same role as
        ' sIndSWBayBow in the size check.
        sSmlBowSWBay = 0
        If bCasementBow Then
            sSmlBowSWBay = oWindow.ParentWindowset.Dimensions("Individual Frame Width").Value
        Else
            sSmlBowSWBay = oWindow.ParentWindowset.Dimensions("Flanker Frame Width").Value
        End If

        sCntrSWBay = 0
        If bCasementBow = False Then
            sCntrSWBay = oWindow.ParentWindowset.Dimensions("Center Frame Width").Value
        End If

        oCWDim = oWindow.Dimensions("Call Width")
        ' Only the call width is read. Without an answer strCW stays empty and the non-vinyl
        ' casement bow rule cannot match.
        If Not oCWDim.CurrentAnswer Is Nothing Then
            strCW = oWindow.Dimensions("Call Width").CurrentAnswer.DisplayName
        End If

        If bVinyl = True And bCasementBay = True Then 'VinylCasementBay
            If strAngle <> "90" Then
                If sSmlBowSWBay = 17.5 Or sSmlBowSWBay = 23.5 Then bIndSWBow = True
            ElseIf strAngle = "90" Then
                If sSmlBowSWBay = 17.5 Then bIndSWBow = True
            End If
            If strCntrPict = "Yes" And bVinyl = "True" And bCasementBay = True Then
                If sCntrSWBay = 47.5 Or sCntrSWBay = 71.5 Then bCntrSWBay = True
            End If

            ' Without a center picture, a matching flanker width alone is enough for the bay flag.
            If strCntrPict <> "Yes" And bIndSWBow = True Then
                bIndSWBay = True
            ElseIf strCntrPict = "Yes" And bIndSWBow = True And bCntrSWBay = True Then 'Must be True If Yes
                bIndSWBay = True
            End If

        ElseIf bVinyl = True And bCasementBow = True Then 'VinylCasementBow
            ' Vinyl bows pass on an individual width of 17.5 or 23.5 alone.
            If sSmlBowSWBay = 17.5 Or sSmlBowSWBay = 23.5 Then bIndSWBow = True
            If bIndSWBow = True Then
                bSizeMatch2net = True
            End If

        ElseIf bVinyl = True And (bDoubleHungBay = True Or bSingleHungBay = True) Then 'Vinyl Double And Single Hung Bay
            If sSmlBowSWBay = 17.5 Or sSmlBowSWBay = 23.5 Then bIndSWBow = True
            If sCntrSWBay = 47.5 Or sCntrSWBay = 59.5 Then bCntrSWBay = True
            If bIndSWBow = True And bCntrSWBay = True Then
                bIndSWBay = True
            End If

        ElseIf bVinyl = False And bCasementBow = True Then 'Wood & composite CasementBow
            If strCW = "1-8 (N-Series)" Or strCW = "2-0 (W-Series)" Then bIndSWBow = True
            If bIndSWBow = True Then
                bSizeMatch2net = True
            End If

        ElseIf bVinyl = False And bCasementBay = True Then 'Wood & composite CasementBay
            If strAngle <> "90" Then
                If sSmlBowSWBay = 24 Then bIndSWBow = True
                ' In this function the required center width depends on unit count (5 units → 72,
                ' 4 → 48, 3 → 24). The size check uses the same rule at non-90 angles.
                If strCntrPict <> "Yes" And sCntrSWBay = 72 And oWindow.NumberOfUnits = 5 Then bCntrSWBay = True
                If strCntrPict <> "Yes" And sCntrSWBay = 48 And oWindow.NumberOfUnits = 4 Then bCntrSWBay = True
                If strCntrPict <> "Yes" And sCntrSWBay = 24 And oWindow.NumberOfUnits = 3 Then bCntrSWBay = True
            ElseIf strAngle = "90" Then
                If sSmlBowSWBay = 16 Then bIndSWBow = True
                If strCntrPict <> "Yes" And sCntrSWBay = 24 And oWindow.NumberOfUnits = 4 Then bCntrSWBay = True
                If strCntrPict <> "Yes" And sCntrSWBay = 24 And oWindow.NumberOfUnits = 5 Then bCntrSWBay = True
                If strCntrPict <> "Yes" And sCntrSWBay = 24 And oWindow.NumberOfUnits = 3 Then bCntrSWBay = True
            End If

            ' This is the same center-picture rule as in the size check: 48 or 72 at any angle.
            If strCntrPict = "Yes" Then
                If sCntrSWBay = 48 Or sCntrSWBay = 72 Then
                    bCntrSWBay = True
                End If
            End If

            If strCntrPict <> "Yes" And bIndSWBow = True And bCntrSWBay = True Then
                bIndSWBay = True
            ElseIf strCntrPict = "Yes" And bIndSWBow = True And bCntrSWBay = True Then
                bIndSWBay = True
            End If
        End If

        If bVinyl = False And (bDoubleHungBay = True Or bSingleHungBay = True) Then 'Wood & composite Double And Single Hung Bay
            If sSmlBowSWBay = 21.5 Or sSmlBowSWBay = 25.5 Then bIndSWBow = True
            If strCntrPict = "Yes" Then
                If sCntrSWBay = 53.5 Or sCntrSWBay = 61.5 Then bCntrSWBay = True
            End If
            ' This branch is a special case of the next one, because 25.5 and 61.5 are already
            ' among the accepted widths.
            If strCntrPict = "Yes" And sSmlBowSWBay = 25.5 And sCntrSWBay = 61.5 Then
                bIndSWBay = True
            ElseIf strCntrPict = "Yes" And bIndSWBow = True And bCntrSWBay = True Then
                bIndSWBay = True
            End If
        End If

        ' The selector works the same way as in the size check.
        If strWhichOne = "Bay" Then
            Return bIndSWBay
        ElseIf strWhichOne = "Bow" Then
            Return bSizeMatch2net
        Else
            Return False
        End If

    End Function

    ''' <summary>
    ''' Returns a base cost plus a length-scaled cost. For long side, head and sill parts, only the
    ''' length beyond a part-specific threshold is scaled.
    ''' </summary>
    Public Shared Function GetSlideWorksCutToLengthPartCosting(ByVal oWindow As AWindow, ByVal strPart As String, ByVal sLength As Single) As Object

        Dim eReturnCode As PricingReturnCodes
        Dim iOption As Integer
        Dim sBaseCost As Single = 0
        Dim sLengthCost As Single = 0

        iOption = 0
        ' The base cost comes from pricing dimension "77" with the full length. iOption is passed
        ' as 0 to both lookups.
        sBaseCost = oWindow.LookupPricingDim(strPart, "77", sLength, 0, eReturnCode, iOption)
        ' A zero or negative length skips the length lookup, so the result is the base cost alone.
        If sLength > 0 Then
            sLengthCost = oWindow.LookupPricingDim(strPart, "78", sLength, 0, eReturnCode, iOption)
            ' A length lookup above 999990 skips all scaling and is added to the base cost
            ' unchanged.
            If Not (sLengthCost > 999990) Then
                ' For these side parts a length over 126 is cut to the excess, so 150 becomes 24,
                ' while 126 or less is charged in full.
                If strPart = "Track Assy, Side Weatherstrip" Or strPart = "Follower/Interlock Assy, Follower" Or strPart = "Thermal Break, Side" Or strPart = "Track Assy, Side Weatherstrip" Or strPart.StartsWith("Track Assy, Side, 1 3/4""") Or strPart.StartsWith("Track Assy, Side, 2 1/4""") Then
                    If sLength > 126 Then
                        sLength -= 126
                    End If
                ElseIf strPart = "Exterior Sill Nosing, 1 3/4""" Or strPart = "Exterior Sill Nosing, 2 1/4""" Or strPart = "Thermal Break, Head" Or strPart = "Thermal Break, Sill" Or strPart.StartsWith("Track Assy, Head, 1 3/4""") Or strPart.StartsWith("Track Assy, Head, 2 1/4""") Or strPart.StartsWith("Track Assy, Sill, 1 3/4""") Or strPart.StartsWith("Track Assy, Sill, 2 1/4""") Then
                    ' Head and sill parts use 288 instead, so 300 becomes 12.
                    If sLength > 288 Then
                        sLength -= 288
                    End If
                End If

                Dim bThermalBreak As Boolean = False
                If strPart.StartsWith("Thermal Break,") Then
                    bThermalBreak = True
                End If

                ' Thermal breaks scale by length divided by 12; a head break of 300 gives 12 / 12
                ' = 1 times the lookup. Other parts multiply by the length itself.
                If bThermalBreak Then
                    sLengthCost *= sLength / 12
                Else
                    sLengthCost *= sLength
                End If
            End If
        End If

        ' The sum is rounded to the nearest 0.01.
        Return SharedLibrary.MathHelpers.Round(sBaseCost + sLengthCost, 0.01, GeneralMath.RoundDirection.Nearest)

    End Function

#End Region

End Class
