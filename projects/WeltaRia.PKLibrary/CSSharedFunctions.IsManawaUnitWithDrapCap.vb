' These functions answer yes/no questions about a single window unit, working from its
' configuration answers, its catalog data and its drawn geometry. The drip-cap check looks for a
' neighbour in the same sub-mull group that shares a vertical mull with the unit. It then compares
' the two head segments at that mull, and when they line up it reports a shared drip cap and
' returns the cap length through a ByRef argument. The custom-size check matches an exterior
' swinging door's overall width and height against fixed pairs for each panel count and swing. The
' two oversize checks build a series/angle key and ask the catalog for a dimension attribute, one
' by width only and one by width and height. The functions share no state; each one reads only the
' window passed in and that window's parents.
Imports Microsoft.VisualBasic.ControlChars
Imports System.Math
Imports System.Convert
Imports System.Array
Imports System.Drawing.Color
Imports System.Drawing.Graphics
Imports System.text

Imports ZALDETIA.ComponentParser.ComponentShellBuilder
Imports ZALDETIA.ComponentParser.ComponentNotificationBuilder
Imports ZALDETIA.ComponentParser
Imports ZALDETIA.LineParser
Imports WeltaRia
Imports WeltaRia.AMath
Imports WeltaRia.Data
Imports WeltaRia.Graphics
Imports WeltaRia.PKLibrary.CommonConstants
Imports WeltaRia.PKLibrary.SharedLibrary
Imports WeltaRia.PKLibrary.SharedLibrary.CalcComLengthHelpers

Partial Public Class CSSharedFunctions
    Inherits VSAPKLibrary

#Region "Manawa"

    ''' <summary>
    ''' Returns True when this unit's head meets the head of an adjacent unit in its sub-mull group,
    ''' so that one drip cap can span both units. In that case the total length is also returned in
    ''' sDripCapLength. A neighbour is any window in the group that holds the very same Mull object
    ''' (tested with Is) on the facing side. The right side is searched first, then the left.
    ''' </summary>
    Private Shared Function IsManawaUnitWithDrapCap(ByVal SourceWindow As AWindow, ByRef sDripCapLength As Single) As Boolean
        Dim IsVinyl As Boolean
        Dim IsBowBay As Boolean
        Dim DripCapOnSill As Boolean = False
        Dim sUnitModel As String
        Dim sCasingJambTrimExteriorCasingAccessories As String
        Dim sCasingJambTrimDripCap As String

        ' Because the length is ByRef, it is reset here so that every False return, early or late,
        ' hands the caller 0 rather than a value from an earlier call.
        sDripCapLength = 0

        'start checking booleans 
        IsVinyl = CC_IsVinyl(SourceWindow)
        IsBowBay = CC_IsBowBay(SourceWindow)

        sUnitModel = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Model")
        sCasingJambTrimExteriorCasingAccessories = GetQuestionCurrentBackEndValue(SourceWindow.ParentWrapping, "Casing-Jambs-Trim", "Exterior Casing/Accessories")
        sCasingJambTrimDripCap = GetQuestionCurrentBackEndValue(SourceWindow.ParentWrapping, "Casing-Jambs-Trim", "Drip Cap")

        ' A Forgent Series unit is excluded unless its exterior casing answer is exactly "No
        ' Casing". The string comparison is exact and case-sensitive.
        If SourceWindow.SeriesName = "Forgent Series" AndAlso sCasingJambTrimExteriorCasingAccessories <> "No Casing" Then
            Return False
        End If

        ' Only vinyl units that are not bow/bay and not Teutonic Series go on to the geometry
        ' tests. Every other unit falls through to return False.
        If IsVinyl = True And IsBowBay = False _
            And SourceWindow.SeriesName <> "Teutonic Series" Then
            Dim bAllOptima As Boolean
            bAllOptima = True
            ' bAllOptima stays True only when no top mull carries a mull type. An empty TopMulls
            ' collection also leaves it True.
            For Each oMull As Mull In SourceWindow.TopMulls
                If oMull.MullType <> MullTypes.Mull_Type_None Then
                    bAllOptima = False
                End If
            Next

            Dim hasHeadExpander As Boolean
            Dim hasFinRemoval As Boolean
            Dim oWrapping As AVSAWrapping
            hasHeadExpander = False
            hasFinRemoval = False
            oWrapping = SourceWindow.ParentWrapping
            If Not oWrapping Is Nothing Then
                Dim sCasingJambReplacementPrep As String
                Dim sCasingJambInstallationPrep As String
                Dim sCasingJambTrimExteriorCasingAccessories2 As String
                sCasingJambReplacementPrep = GetQuestionCurrentBackEndValue(SourceWindow.ParentWrapping, "Casing-Jambs-Trim", "Replacement Prep")
                sCasingJambInstallationPrep = GetQuestionCurrentBackEndValue(SourceWindow.ParentWrapping, "Casing-Jambs-Trim", "Installation Prep")
                sCasingJambTrimExteriorCasingAccessories2 = GetQuestionCurrentBackEndValue(SourceWindow.ParentWrapping, "Casing-Jambs-Trim", "Exterior Casing/Accessories")
                ' A head expander can be named in either the replacement-prep answer or the
                ' exterior casing answer. Contains is a case-sensitive substring test, so any
                ' answer text that includes the phrase counts.
                If sCasingJambReplacementPrep.Contains("Head Expander") Or sCasingJambTrimExteriorCasingAccessories2.Contains("Head Expander") Then
                    hasHeadExpander = True
                End If

                ' Fin removal can come from either prep answer. The two checks are independent, so
                ' either one alone is enough to set the flag.
                If sCasingJambReplacementPrep.Contains("Remove Fin") Then
                    hasFinRemoval = True
                End If
                If sCasingJambInstallationPrep.Contains("Remove Fin") Then
                    hasFinRemoval = True
                End If
            End If


            ' Sharing is only considered when the unit has nothing mulled above it and needs
            ' neither a head expander nor fin removal.
            If bAllOptima = True And hasHeadExpander = False And hasFinRemoval = False Then

                Dim oSMG As MullHelpers.SubMullGroup
                ' When no sub-mull group is found, both passes are skipped and the result stays
                ' False.
                oSMG = MullHelpers.GetSMGFromWindow(SourceWindow)

                If Not oSMG Is Nothing Then

                    ' Right-hand pass: each mull on the source's right side is matched against the
                    ' left mulls of every window in the group, which finds the unit directly to
                    ' the right.
                    For Each VmullfromSourceWindow As Mull In SourceWindow.RightMulls
                        For Each oWID As AWindow In oSMG.WIDs
                            Dim WidthToUse_AreMullsTheSame As Single = 0

                            Dim HasNoOptima As Boolean = True
                            Dim HasOptima As Boolean = False
                            For Each VmullfromTestWindow As Mull In oWID.LeftMulls
                                If VmullfromSourceWindow Is VmullfromTestWindow Then
                                    HasOptima = True
                                    ' The matched neighbour qualifies only when it also has no
                                    ' typed mull on top. One typed top mull is enough to reject
                                    ' it.
                                    For Each HorIn1 As Mull In oWID.TopMulls
                                        If HorIn1.MullType <> 0 Then
                                            HasNoOptima = False
                                        End If
                                    Next

                                    WidthToUse_AreMullsTheSame = VmullfromSourceWindow.Width
                                End If
                            Next
                            If HasOptima = True And HasNoOptima = True Then

                                Dim oWindowList As New WindowList
                                oWindowList.Add(SourceWindow)
                                Dim oSegments As CompSegment()
                                ' The source is wrapped in a one-item list because
                                ' GetConfigurationsCompSegs takes a WindowList; the segments
                                ' returned are the source's own configuration segments.
                                oSegments = GetConfigurationsCompSegs(oWindowList)

                                Dim SourceWindow_HeadComp As New CompSegment
                                If Not oSegments Is Nothing Then
                                    For Each oSeg As CompSegment In oSegments
                                        ' The head segment is chosen by an exact X match between
                                        ' its end point and the source's right edge, which is the
                                        ' end that touches the shared mull. The first such segment
                                        ' wins.
                                        If oSeg.Orientation.ToString().Contains("Head") And oSeg.EndPoint.X = SourceWindow.EndX Then
                                            SourceWindow_HeadComp = oSeg
                                            Exit For
                                        End If
                                    Next
                                End If

                                Dim oWIDList_FromWindow As New WindowList
                                oWIDList_FromWindow.Add(oWID)
                                Dim oSegments_FromWindow As CompSegment()
                                oSegments_FromWindow = GetConfigurationsCompSegs(oWIDList_FromWindow)

                                Dim WhichWindow_HeadComp As New CompSegment
                                If Not oSegments_FromWindow Is Nothing Then
                                    For Each oSeg As CompSegment In oSegments_FromWindow
                                        ' On the neighbour, the head segment whose start point
                                        ' sits exactly at its left edge is taken, since that end
                                        ' faces the source across the mull.
                                        If oSeg.Orientation.ToString().Contains("Head") And oSeg.StartPoint.X = oWID.StartX Then
                                            WhichWindow_HeadComp = oSeg
                                            Exit For
                                        End If
                                    Next
                                End If

                                If SourceWindow_HeadComp.CompLength > 0 And WhichWindow_HeadComp.CompLength > 0 Then
                                    Dim AlignY As Boolean = False
                                    ' The heads count as aligned when the vertical gap between
                                    ' their meeting ends is no more than the mull width. For
                                    ' example, with a width of 1.0, Y values of 50.0 and 50.75
                                    ' give 0.75, which is aligned, while 50.0 and 51.5 give 1.5,
                                    ' which is not.
                                    If Abs(SourceWindow_HeadComp.EndPoint.Y - WhichWindow_HeadComp.StartPoint.Y) <= WidthToUse_AreMullsTheSame Then
                                        AlignY = True
                                    End If
                                    If AlignY = True Then
                                        If SourceWindow_HeadComp.Seg.SegmentType = SegmentTypes.Segment_Radius Or WhichWindow_HeadComp.Seg.SegmentType = SegmentTypes.Segment_Radius Then
                                            'does one of them have a radius
                                            If (SourceWindow_HeadComp.Seg.SegmentType = SegmentTypes.Segment_Radius And WhichWindow_HeadComp.Seg.SegmentType = SegmentTypes.Segment_Radius) _
                                                AndAlso (SinglesAreEqual(SourceWindow_HeadComp.RadSeg.CenterX, WhichWindow_HeadComp.RadSeg.CenterX) _
                                                And SinglesAreEqual(SourceWindow_HeadComp.RadSeg.CenterY, WhichWindow_HeadComp.RadSeg.CenterY) _
                                                And SinglesAreEqual(SourceWindow_HeadComp.RadSeg.Radius, WhichWindow_HeadComp.RadSeg.Radius)) Then
                                                ' The AndAlso above ensures RadSeg is read only
                                                ' after both segments are confirmed to be radius
                                                ' segments.
                                                DripCapOnSill = True
                                            Else
                                                'find out where they end and then compare lowH here versus lowH there
                                                If SourceWindow.EndY <= SourceWindow_HeadComp.EndPoint.Y And oWID.EndY <= WhichWindow_HeadComp.StartPoint.Y Then
                                                    DripCapOnSill = True
                                                End If
                                            End If
                                        Else
                                            DripCapOnSill = True
                                        End If
                                    End If
                                End If
                                If DripCapOnSill = True Then
                                    If Not oSegments Is Nothing Then
                                        For Each oSeg As CompSegment In oSegments
                                            If oSeg.Orientation.ToString().Contains("Head") Then
                                                ' Every head segment of the source adds to the
                                                ' length, not only the segment that reaches the
                                                ' mull.
                                                sDripCapLength = sDripCapLength + oSeg.CompLength
                                            End If
                                        Next
                                    End If

                                    ' The straight-line distance across the mull, from the source
                                    ' head's end to the neighbour head's start, is then added. For
                                    ' example, heads summing to 36 with meeting points (36, 80)
                                    ' and (37, 80) give 36 + 1 = 37.
                                    sDripCapLength = sDripCapLength + Sqrt((SourceWindow_HeadComp.EndPoint.X - WhichWindow_HeadComp.StartPoint.X) ^ 2 + (SourceWindow_HeadComp.EndPoint.Y - WhichWindow_HeadComp.StartPoint.Y) ^ 2)

                                End If
                            End If
                            ' DripCapOnSill is declared outside both loops. Once it is True, these
                            ' two exits stop the search at the first neighbour that qualifies.
                            If DripCapOnSill = True Then
                                Exit For
                            End If
                        Next
                        If DripCapOnSill = True Then
                            Exit For
                        End If
                    Next

                    ' The left-hand pass mirrors the right and runs only when no right neighbour
                    ' qualified. It matches the source's left mulls against each candidate's right
                    ' mulls.
                    If DripCapOnSill = False Then
                        For Each VmullfromSourceWindow As Mull In SourceWindow.LeftMulls
                            For Each oWID As AWindow In oSMG.WIDs
                                Dim WidthToUse_AreMullsTheSame As Single = 0

                                Dim HasNoOptima As Boolean = True
                                Dim HasOptima As Boolean = False
                                For Each VmullfromTestWindow As Mull In oWID.RightMulls
                                    If VmullfromSourceWindow Is VmullfromTestWindow Then
                                        HasOptima = True
                                        For Each HorIn1 As Mull In oWID.TopMulls
                                            If HorIn1.MullType <> MullTypes.Mull_Type_None Then
                                                HasNoOptima = False
                                            End If
                                        Next

                                        WidthToUse_AreMullsTheSame = VmullfromSourceWindow.Width
                                    End If
                                Next
                                If HasOptima = True And HasNoOptima = True Then

                                    Dim oWindowList As New WindowList
                                    oWindowList.Add(SourceWindow)
                                    Dim oSegments As CompSegment()
                                    oSegments = GetConfigurationsCompSegs(oWindowList)

                                    Dim SourceWindow_HeadComp As New CompSegment
                                    If Not oSegments Is Nothing Then
                                        For Each oSeg As CompSegment In oSegments
                                            ' On the left side, the source's head segment is the
                                            ' one starting exactly at its left edge StartX.
                                            If oSeg.Orientation.ToString().Contains("Head") And oSeg.StartPoint.X = SourceWindow.StartX Then
                                                SourceWindow_HeadComp = oSeg
                                                Exit For
                                            End If
                                        Next
                                    End If

                                    Dim oWIDList_FromWindow As New WindowList
                                    oWIDList_FromWindow.Add(oWID)
                                    Dim oSegments_FromWindow As CompSegment()
                                    oSegments_FromWindow = GetConfigurationsCompSegs(oWIDList_FromWindow)

                                    Dim WhichWindow_HeadComp As New CompSegment
                                    If Not oSegments_FromWindow Is Nothing Then
                                        For Each oSeg As CompSegment In oSegments_FromWindow
                                            ' The neighbour's head segment is the one ending
                                            ' exactly at its right edge EndX, which faces the
                                            ' source.
                                            If oSeg.Orientation.ToString().Contains("Head") And oSeg.EndPoint.X = oWID.EndX Then
                                                WhichWindow_HeadComp = oSeg
                                                Exit For
                                            End If
                                        Next
                                    End If

                                    If SourceWindow_HeadComp.CompLength > 0 And WhichWindow_HeadComp.CompLength > 0 Then
                                        Dim AlignY As Boolean = False
                                        ' The tolerance test here compares the source head's start
                                        ' Y with the neighbour head's end Y, again against the
                                        ' shared mull width.
                                        If Abs(SourceWindow_HeadComp.StartPoint.Y - WhichWindow_HeadComp.EndPoint.Y) <= WidthToUse_AreMullsTheSame Then
                                            AlignY = True
                                        End If
                                        If AlignY = True Then
                                            If SourceWindow_HeadComp.Seg.SegmentType = SegmentTypes.Segment_Radius Or WhichWindow_HeadComp.Seg.SegmentType = SegmentTypes.Segment_Radius Then
                                                'does one of them have a radius
                                                If (SourceWindow_HeadComp.Seg.SegmentType = SegmentTypes.Segment_Radius And WhichWindow_HeadComp.Seg.SegmentType = SegmentTypes.Segment_Radius) _
                                                    AndAlso (SinglesAreEqual(SourceWindow_HeadComp.RadSeg.CenterX, WhichWindow_HeadComp.RadSeg.CenterX) _
                                                    And SinglesAreEqual(SourceWindow_HeadComp.RadSeg.CenterY, WhichWindow_HeadComp.RadSeg.CenterY) _
                                                    And SinglesAreEqual(SourceWindow_HeadComp.RadSeg.Radius, WhichWindow_HeadComp.RadSeg.Radius)) Then
                                                    DripCapOnSill = True
                                                Else
                                                    'find out where they end and then compare lowH here versus lowH there
                                                    If SourceWindow.EndY <= SourceWindow_HeadComp.StartPoint.Y And oWID.EndY <= WhichWindow_HeadComp.EndPoint.Y Then
                                                        DripCapOnSill = True
                                                    End If
                                                End If
                                            Else
                                                DripCapOnSill = True
                                            End If
                                        End If
                                    End If
                                    ' In this pass the length is the sum of the source's head
                                    ' segment lengths. The check on oSegments avoids looping over
                                    ' Nothing.
                                    If DripCapOnSill = True AndAlso Not oSegments Is Nothing Then
                                        For Each oSeg As CompSegment In oSegments
                                            If oSeg.Orientation.ToString().Contains("Head") Then
                                                sDripCapLength = sDripCapLength + oSeg.CompLength
                                            End If
                                        Next
                                    End If
                                End If
                                If DripCapOnSill = True Then
                                    Exit For
                                End If
                            Next
                            If DripCapOnSill = True Then
                                Exit For
                            End If
                        Next
                    End If
                End If
            End If
        End If

        ' The length is only added to on paths where the flag is True, so a False result always
        ' comes with a length of 0.
        Return DripCapOnSill

    End Function


#End Region

#Region "DETERMINE IF REMOD BY CUSTOM WIDTH"
    '''''''''''' CUSTOM WIDTHS RESPONSE FUNCTION ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    Private Shared Function DetermineIfRemodbyCustomSize(ByVal oWindow As Window) As Boolean
        Dim blnUltra As Boolean

        Dim blnCustomSize As Boolean
        Dim blnInswing As Boolean

        Dim blnRaisedSill As Boolean

        ' Returns True only for Heritage or Ultra exterior swinging doors, authorised for the
        ' remod raised-door rule, whose overall width and height equal one of the fixed pairs for
        ' their panel count and swing. Every other case returns False.
        If oWindow.ParentWindowset.Name.Contains("Exterior Swinging Door") = False Then
            Return False
        End If

        ' A door without this authorisation returns False before any sizes are read.
        If CC_IsRemodRaisedDoorNoUpChargeAuthorized(oWindow) = False Then
            Return False
        End If

        blnCustomSize = CC_IsCustomSizeUnit(oWindow)

        blnUltra = CC_IsUltra(oWindow)


        Dim bHERITAGE As Boolean = CC_IsHeritage(oWindow)
        Dim sCustomWidth As Single
        Dim sCustomHeight As Single
        ' Both sizes come from named CustomValue calculations. They are later compared with = and
        ' no tolerance, so they must match a listed value exactly.
        sCustomWidth = CustomValue("GetOverallBSWidth", oWindow.ParentCommon, oWindow)
        sCustomHeight = CustomValue("GetOverallBSHeight", oWindow.ParentCommon, oWindow)
        Dim strSO As String
        strSO = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Operation")

        Dim iNumberOfPanels As Integer
        iNumberOfPanels = 0
        If Not oWindow.ParentWindowset Is Nothing Then
            If Not oWindow.ParentWindowset.LayoutQuestions("Number of Panels Wide") Is Nothing Then
                ' The panel count is read only when the layout question exists and is stored as an
                ' Integer. A missing question leaves 0, and any count outside 1 to 4 matches no
                ' branch.
                iNumberOfPanels = oWindow.ParentWindowset.LayoutQuestions("Number of Panels Wide").CurrentFloatValue
            End If
        End If

        Dim bWincomLinkSelected As Boolean

        blnRaisedSill = False

        blnInswing = False

        bWincomLinkSelected = False

        ' The operation answer must be exactly "Inswing" or "Outswing". Any other text leaves the
        ' flag False.
        If bHERITAGE = True OrElse blnUltra = True Then
            If strSO = "Inswing" Then


                ' Each panel count accepts two widths and two heights, in any combination. For
                ' example, an inswing 2-panel door of 71.4375 by 95.59375 matches, while a width
                ' of 71.44 does not.
                If iNumberOfPanels = 1 Then
                    If (sCustomWidth = 30.25 Or sCustomWidth = 36.25) _
                        And (sCustomHeight = 79.5 Or sCustomHeight = 95.59375) Then
                        bWincomLinkSelected = True
                    End If
                ElseIf iNumberOfPanels = 2 Then
                    If (sCustomWidth = 59.4375 Or sCustomWidth = 71.4375) _
                        And (sCustomHeight = 79.5 Or sCustomHeight = 95.59375) Then
                        bWincomLinkSelected = True
                    End If
                ElseIf iNumberOfPanels = 3 Then
                    If (sCustomWidth = 88.625 Or sCustomWidth = 106.625) _
                        And (sCustomHeight = 79.5 Or sCustomHeight = 95.59375) Then
                        bWincomLinkSelected = True
                    End If
                ElseIf iNumberOfPanels = 4 Then
                    If (sCustomWidth = 117.84375 Or sCustomWidth = 141.84375) _
                        And (sCustomHeight = 79.5 Or sCustomHeight = 95.59375) Then
                        bWincomLinkSelected = True
                    End If
                End If
            ElseIf strSO = "Outswing" Then
                ' Outswing uses its own width and height values for each panel count. The check
                ' has the same shape as the inswing branch.
                If iNumberOfPanels = 1 Then
                    If (sCustomWidth = 30.84375 Or sCustomWidth = 36.84375) _
                        And (sCustomHeight = 79.375 Or sCustomHeight = 95.46875) Then
                        bWincomLinkSelected = True

                    End If
                ElseIf iNumberOfPanels = 2 Then
                    If (sCustomWidth = 60.125 Or sCustomWidth = 72.125) _
                        And (sCustomHeight = 79.375 Or sCustomHeight = 95.46875) Then
                        bWincomLinkSelected = True
                    End If
                ElseIf iNumberOfPanels = 3 Then
                    If (sCustomWidth = 89.375 Or sCustomWidth = 107.375) _
                        And (sCustomHeight = 79.375 Or sCustomHeight = 95.46875) Then
                        bWincomLinkSelected = True
                    End If
                ElseIf iNumberOfPanels = 4 Then
                    If (sCustomWidth = 118.75 Or sCustomWidth = 142.75) _
                        And (sCustomHeight = 79.375 Or sCustomHeight = 95.46875) Then
                        bWincomLinkSelected = True
                    End If

                End If

            End If
        End If
        ' This is the only explicit return of True. Otherwise execution reaches End Function, and
        ' VB returns the Boolean default of False.
        If bWincomLinkSelected = True Then
            'handled with updated wincom link
            Return True
        End If

    End Function

    ''' <summary>
    ''' Returns whether a bow/bay unit is listed as oversized by rough-opening width alone.
    ''' strWhichOne selects the bay result or the bow result, and any other value, like any unit
    ''' that is not bow/bay, returns False.
    ''' </summary>
    Private Shared Function DetermineOversizedBayBowWidth(ByVal oWindow As Window, ByVal strWhichOne As String) As Boolean

        Dim blnBowBay As Boolean
        blnBowBay = CC_IsBowBay(oWindow)
        If blnBowBay = True Then
            Dim blnCasementBow As Boolean
            Dim blnCasementBay As Boolean

            Dim blnBay As Boolean
            Dim blnDoubleHungBay As Boolean
            Dim blnSingleHungBay As Boolean
            Dim strBowOversize As String
            Dim strBayOversize As String
            Dim strAngle As String
            Dim strSeries As String
            strSeries = ""
            strAngle = ""

            Dim strRetrievedBayBowCatalogAttribOvsize As String

            strRetrievedBayBowCatalogAttribOvsize = ""
            strBayOversize = ""
            strBowOversize = ""

            blnCasementBay = CC_IsCasementBay(oWindow)
            blnCasementBow = CC_IsCasementBow(oWindow)

            blnBay = CC_IsBay(oWindow)

            blnDoubleHungBay = CC_IsDoubleHungBay(oWindow)
            blnSingleHungBay = CC_IsSingleHungBay(oWindow)

            Dim sCustomWidth As Single
            sCustomWidth = CustomValue("GetOverallROWidth", oWindow.ParentCommon, oWindow)

            ' Series names map to a catalog series key, and the first Contains match wins. A name
            ' that contains none of the three leaves the key empty.
            If CStr(oWindow.SeriesName).Contains("Heritage") Then
                strSeries = "Wood"
            ElseIf CStr(oWindow.SeriesName).Contains("Classic") Then
                strSeries = "Classic"
            ElseIf CStr(oWindow.SeriesName).Contains("Ultra") Then
                strSeries = "Ultra"
            End If

            If blnBay = True Then
                ' The angle answer is read only for bay units. For other units strAngle stays
                ' empty, so a key such as "Ultra-" is built.
                strAngle = oWindow.ParentWindowset.Dimensions("Angle Of Deflection").CurrentAnswer.ToString()
            End If

            If blnDoubleHungBay = True Or blnSingleHungBay = True Then

                ''''''''''''''''''''''
                'Bay OR BOW
                ''''''''''''''''''''''

                'WE ARE TESTING BY WIDTH  '''''''''''''
                strRetrievedBayBowCatalogAttribOvsize = strSeries & "-" & strAngle
                ' The key joins series and angle, so a Classic unit with angle answer 30 looks up
                ' "Classic-30". The result string is compared with "Oversized" further down.
                strBayOversize = oWindow.DataAccess.LookupDimAttr(strRetrievedBayBowCatalogAttribOvsize, "27", sCustomWidth, 999, Nothing)

            End If 'blnDoubleHungBay OR SingleHung

            If blnCasementBay = True Then
                '%%%%%%'''''''''''''''''
                'Bay and BOW CASEMENT
                '%%%%%%'''''''''''''''''

                'WE ARE TESTING BY WIDTH  '''''''''''''
                strRetrievedBayBowCatalogAttribOvsize = strSeries & "-" & strAngle
                ' When both hung and casement-bay flags are set, this later lookup overwrites
                ' strBayOversize, so the casement result is the one used.
                strBayOversize = oWindow.DataAccess.LookupDimAttr(strRetrievedBayBowCatalogAttribOvsize, "25", sCustomWidth, 999, Nothing)

            End If 'blnCasementBay = True
            If blnCasementBow = True Then
                '%%%%%%'''''''''''''''''
                'Bay and BOW CASEMENT
                '%%%%%%'''''''''''''''''

                'WE ARE TESTING BY WIDTH  '''''''''''''
                strBowOversize = oWindow.DataAccess.LookupDimAttr(strSeries, "26", sCustomWidth, 999, Nothing)

            End If 'blnCasementBow = True
            ' The result is True only when the chosen lookup returned exactly "Oversized". An
            ' empty or different value gives False.
            If strWhichOne = "Bay" Then
                If strBayOversize = "Oversized" Then
                    Return True
                Else
                    Return False
                End If
            ElseIf strWhichOne = "Bow" Then
                If strBowOversize = "Oversized" Then
                    Return True
                Else
                    Return False
                End If
            End If

        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Same flow as DetermineOversizedBayBowWidth, but it passes both rough-opening width and
    ''' height to the catalog lookup and uses its own attribute identifiers. It also returns False
    ''' for units that are not bow/bay and for any strWhichOne other than "Bay" or "Bow".
    ''' </summary>
    Private Shared Function DetermineOversizedBayBow(ByVal oWindow As Window, ByVal strWhichOne As String) As Boolean
        Dim blnBowBay As Boolean
        blnBowBay = CC_IsBowBay(oWindow)
        If blnBowBay = True Then
            Dim blnCasementBow As Boolean
            Dim blnCasementBay As Boolean

            Dim blnBay As Boolean
            Dim blnDoubleHungBay As Boolean
            Dim blnSingleHungBay As Boolean
            Dim strBowOversize As String
            Dim strBayOversize As String
            Dim strAngle As String
            Dim strSeries As String
            strSeries = ""
            strAngle = ""

            Dim strRetrievedBayBowCatalogAttribOvsize As String

            strRetrievedBayBowCatalogAttribOvsize = ""
            strBayOversize = ""
            strBowOversize = ""

            blnCasementBay = CC_IsCasementBay(oWindow)
            blnCasementBow = CC_IsCasementBow(oWindow)

            blnBay = CC_IsBay(oWindow)

            blnDoubleHungBay = CC_IsDoubleHungBay(oWindow)
            blnSingleHungBay = CC_IsSingleHungBay(oWindow)

            Dim sCustomWidth As Single
            Dim sCustomHeight As Single
            sCustomWidth = CustomValue("GetOverallROWidth", oWindow.ParentCommon, oWindow)
            ' The height is read alongside the width so that both can be passed to each lookup as
            ' the two dimensions.
            sCustomHeight = CustomValue("GetOverallROHeight", oWindow.ParentCommon, oWindow)

            If CStr(oWindow.SeriesName).Contains("Heritage") Then
                strSeries = "Wood"
            ElseIf CStr(oWindow.SeriesName).Contains("Classic") Then
                strSeries = "Classic"
            ElseIf CStr(oWindow.SeriesName).Contains("Ultra") Then
                strSeries = "Ultra"
            End If

            If blnBay = True Then
                strAngle = oWindow.ParentWindowset.Dimensions("Angle Of Deflection").CurrentAnswer.ToString()
            End If
            If blnDoubleHungBay = True Or blnSingleHungBay = True Then

                ''''''''''''''''''''''
                'Bay OR BOW
                ''''''''''''''''''''''

                strRetrievedBayBowCatalogAttribOvsize = strSeries & "-" & strAngle
                strBayOversize = oWindow.DataAccess.LookupDimAttr(strRetrievedBayBowCatalogAttribOvsize, "10", sCustomWidth, sCustomHeight, Nothing)

            End If 'blnDoubleHungBay OR SingleHung

            If blnCasementBay = True Then
                '%%%%%%'''''''''''''''''
                'Bay and BOW CASEMENT
                '%%%%%%'''''''''''''''''

                strRetrievedBayBowCatalogAttribOvsize = strSeries & "-" & strAngle
                strBayOversize = oWindow.DataAccess.LookupDimAttr(strRetrievedBayBowCatalogAttribOvsize, "8", sCustomWidth, sCustomHeight, Nothing)

            End If 'blnCasementBay = True
            If blnCasementBow = True Then
                '%%%%%%'''''''''''''''''
                'Bay and BOW CASEMENT
                '%%%%%%'''''''''''''''''

                strBowOversize = oWindow.DataAccess.LookupDimAttr(strSeries, "9", sCustomWidth, sCustomHeight, Nothing)

            End If 'blnCasementBow = True
            ' As in the width-only version, only an exact "Oversized" string gives True for the
            ' side that was asked about.
            If strWhichOne = "Bay" Then
                If strBayOversize = "Oversized" Then
                    Return True
                Else
                    Return False
                End If
            ElseIf strWhichOne = "Bow" Then
                If strBowOversize = "Oversized" Then
                    Return True
                Else
                    Return False
                End If
            End If

        Else
            Return False
        End If
    End Function

#End Region

End Class
