' Prices the frame of a lift/slide window by turning its unit answers into track counts for the
' left side, the right side and across the top, then multiplying price-book rates by the unit's
' width or height after the division by 12. The counts start from the layout answers and are
' reshaped in a fixed order: top track for stacking or an operable center, then pocket and hinging
' overrides, flush equalizing, and stack-to-center halving. The final counts become lookup keys
' together with a sill code. A per-panel base charge and an optional pocket charge are then added.
' A sill-only unit returns just the width-based charge from the "161" lookup.
Imports System.Math
Imports ZALDETIA.ClassLibrary
Imports ZALDETIA.Interface
Imports System.Windows.Forms
Imports TormeVex

Partial Public Class TaldaNix_2021
    Inherits WeltaRia.VSAPKLibrary

#Region "Custom PK Function_3050"
    ''' <summary>
    ''' Returns the summed adjustment as a Single. Every component starts at zero, so a skipped
    ''' lookup adds nothing. Later count blocks overwrite earlier ones, so the order of the blocks
    ''' below decides the keys.
    ''' </summary>
    Private Function LiftSlideFramePrice(ByVal oCommon As WeltaRia.VSACommon, ByVal oWindow As WeltaRia.Window) As Single

        Dim oBaseWindow As Window
        Dim nPriceID As Integer

        Dim fTopTrack As Single

        Dim nTotalPriceAdj As Single
        Dim fPriceSlideFrameBase As Single
        Dim fPriceSlideFrameTrackBase As Single
        Dim fPriceSlideFramePocket As Single
        Dim fPriceSlideFrameTrackPocket As Single
        Dim fTrackLinearFT As Single
        Dim fFrameLinearFT As Single

        Dim ParticipantID As Single
        Dim strOneRate As String
        Dim strType As String
        Dim strTotalTracks As String
        Dim strLHTracks
        Dim strRHTracks
        Dim strContTracks
        Dim strTopTracks
        Dim strNStackDirection
        Dim strPocket As String
        Dim strHinging As String
        Dim strSill

        Dim fSillOPS As Single
        Dim fSlideFrameLH As Single
        Dim fSlideFrameRH As Single
        Dim fSlideFrameCnt As Single
        Dim strFSLHTracks
        Dim strFSRHTracks
        Dim strFSContTracks
        Dim fTotalPriceFT As Single
        Dim fNumberOfPanelswide As Single
        Dim bAllStat As Boolean

        nTotalPriceAdj = 0
        ParticipantID = 0
        fPriceSlideFrameTrackBase = 0
        fPriceSlideFramePocket = 0
        fPriceSlideFrameBase = 0
        fPriceSlideFrameTrackPocket = 0
        fTrackLinearFT = 0
        fFrameLinearFT = 0
        ' When the windowset has no "Number of Panels Wide" answer, the count stays at 1, and
        ' that scales both per-panel charges below.
        fNumberOfPanelswide = 1
        fTotalPriceFT = 0
        fSillOPS = 0
        fSlideFrameLH = 0
        fSlideFrameRH = 0
        fSlideFrameCnt = 0
        fTopTrack = 0

        ' The top-track string keeps this single space whenever the computed top count is zero,
        ' because it is only overwritten for a non-zero count.
        strSill = " "
        strFSRHTracks = " "
        strFSLHTracks = " "
        strFSContTracks = " "
        strTopTracks = " "

        'Declare variables for if/then statments
        Dim bOperableCenter As Boolean
        Dim bOnlySill As Boolean


        'Find the 'parent' window
        oBaseWindow = oWindow
        Do Until oBaseWindow.ParentWindow Is Nothing
            oBaseWindow = CType(oBaseWindow.ParentWindow, WeltaRia.Window)
        Loop

        nPriceID = GetPriceBookID(oWindow.LibraryObject)
        strType = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Sill Type", True, "")
        strOneRate = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Pricing Lookup", False, "")
        ' Track counts come back as text and are parsed with Frac2Num further down. An empty
        ' answer leaves the matching count at zero.
        strTotalTracks = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Total Number of Tracks", False, "")
        strLHTracks = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Number of LH Tracks", False, "")
        strRHTracks = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Number of RH Tracks", False, "")
        strContTracks = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Number of Continuous Tracks", False, "")
        strNStackDirection = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Stacking Direction", True, "")
        strPocket = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Pocket", True, "")
        strHinging = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Hinging", True, "")

        'Get the box size per foot
        Dim fBoxWidth As Single
        fBoxWidth = CSSharedFunctions.CustomValue("CalculateBoxSizeWidthPerFt", oCommon, oWindow)
        Dim fBoxHeight As Single
        fBoxHeight = CSSharedFunctions.CustomValue("CalculateBoxSizeHeightPerFt", oCommon, oWindow)

        Dim oWindowset As WeltaRia.Windowset
        oWindowset = Nothing
        If oWindow.ParentWindowset Is Nothing = False Then
            oWindowset = CType(oWindow.ParentWindowset, WeltaRia.Windowset)
        End If

        bOperableCenter = CSSharedFunctions.CC_IsCenterOpen(oWindow)
        bOnlySill = CSSharedFunctions.CC_IsComponentPartsSillOnly(oWindow)

        ' Offsets come from a PK library class function run with the NoBubbles tip-to-tip type.
        ' The side offsets widen, and the top and bottom offsets heighten, the display size used
        ' by every dimension-scaled charge.
        Dim oTipToTipsOffset As OffsetSettings = CType(LibraryObject.RunPKLibraryClassFunction(215, "WindowDimensionLogic", "GetTipToTipOffsets", New Object() {oWindowset, WeltaRia.TipToTipTypes.NoBubbles}), OffsetSettings)

        Dim fDisplayTotalWidth As Single
        ' Width plus both side offsets is divided by 12 and rounded to 0.01. For example, 96 with
        ' offsets of 2 and 2 gives 100 / 12 = 8.333, stored as 8.33.
        fDisplayTotalWidth = CSng((oWindow.Width + oTipToTipsOffset.LeftSideOffset + oTipToTipsOffset.RightSideOffset) / 12)
        fDisplayTotalWidth = CSng(SharedLibrary.MathHelpers.Round(fDisplayTotalWidth, 0.01, GeneralMath.RoundDirection.CDIR_Nearest))
        Dim fDisplayTotalheight As Single
        ' Height is handled the same way: 84 + 1 + 1 = 86, and 86 / 12 = 7.167, stored as 7.17.
        ' This value feeds the side-track and pocket charges.
        fDisplayTotalheight = CSng((oWindow.Height + oTipToTipsOffset.TopOffset + oTipToTipsOffset.BottomOffset) / 12)
        fDisplayTotalheight = CSng(SharedLibrary.MathHelpers.Round(fDisplayTotalheight, 0.01, GeneralMath.RoundDirection.CDIR_Nearest))

        bAllStat = CSSharedFunctions.CC_IsAllStat(oWindow)

        If oWindow.ParentWindowset Is Nothing = False Then
            If Not oWindow.ParentWindowset.LayoutQuestions("Number of Panels Wide") Is Nothing Then
                ' Read only when both the parent windowset and this layout question exist.
                fNumberOfPanelswide = oWindow.ParentWindowset.LayoutQuestions("Number of Panels Wide").CurrentFloatValue
            End If
        End If

        If strTotalTracks <> "" Then
            fSillOPS = CommonConstants.Frac2Num(strTotalTracks)
        End If

        If Not strLHTracks = "" Then
            fSlideFrameLH = CommonConstants.Frac2Num(CStr(strLHTracks))
        End If
        If Not strRHTracks = "" Then
            fSlideFrameRH = CommonConstants.Frac2Num(CStr(strRHTracks))
        End If
        If Not strContTracks = "" Then
            fSlideFrameCnt = CommonConstants.Frac2Num(CStr(strContTracks))
        End If

        'Track Count
        fTopTrack = fSillOPS

        ' The top count begins as the total track count and changes in at most one of two
        ' exclusive cases. In the first, all panels are stationary, panels wide is not 1 and the
        ' unit stacks to center: 3 or 9 panels wide only rounds the total to a whole number, and
        ' any other width takes (total + 1) / 2, so 5 tracks gives 3. Otherwise, an operable
        ' center subtracts the smaller side count: 6 total with LH 4 and RH 2 leaves 4, and equal
        ' sides subtract RH.
        If bAllStat = True And fNumberOfPanelswide <> 1 Then
            If strNStackDirection = "Stack to Center" Then
                If fNumberOfPanelswide = 3 Or fNumberOfPanelswide = 9 Then
                    fTopTrack = CSng(fTopTrack)
                    fTopTrack = SharedLibrary.MathHelpers.Round(fTopTrack, 1, GeneralMath.RoundDirection.CDIR_Nearest)
                Else
                    fTopTrack = (fTopTrack + 1) / 2
                End If
            End If
        ElseIf bOperableCenter = True Then
            If fSlideFrameLH >= fSlideFrameRH Then
                fTopTrack = fTopTrack - fSlideFrameRH
            ElseIf fSlideFrameRH >= fSlideFrameLH Then
                fTopTrack = fTopTrack - fSlideFrameLH
            End If
        End If

        '===Left and Right Pockets===
        If strPocket = "Pocket on Left - ISV" Or strPocket = "Pocket on Both Sides" Then
            ' A left or both-sides pocket forces LH to 1 and sets RH to the full total for a flush
            ' sill, or to 1 otherwise. Hinging "S" sets LH to 2, a right-only pocket keeps the
            ' answered LH, and anything else adds the continuous tracks to LH.
            fSlideFrameLH = 1
            If strType.Contains("Flush") Then
                fSlideFrameRH = fSillOPS
            Else
                fSlideFrameRH = 1
            End If
        ElseIf strHinging = "S" Then
            fSlideFrameLH = 2
        ElseIf strPocket = "Pocket on Right - ISV" Then
            ' Leave layout question response alone - do nothing
        Else
            fSlideFrameLH = fSlideFrameLH + fSlideFrameCnt
        End If

        If strPocket = "Pocket on Right - ISV" Or strPocket = "Pocket on Both Sides" Then
            ' This right-side block runs after the left one, so for a both-sides pocket it decides
            ' the result: a flush sill ends with LH equal to the total and RH 1, and a non-flush
            ' sill with both at 1. With no pocket and no "S" hinging, continuous tracks are added
            ' to both sides, so LH 2, RH 1 and continuous 1 give 3 and 2.
            fSlideFrameRH = 1
            If strType.Contains("Flush") Then
                fSlideFrameLH = fSillOPS
            Else
                fSlideFrameLH = 1
            End If
        ElseIf strHinging = "S" Then
            fSlideFrameRH = 2
        ElseIf strPocket = "Pocket on Left - ISV" Then
            ' Leave layout question response alone - do nothing
        Else
            fSlideFrameRH = fSlideFrameRH + fSlideFrameCnt
        End If

        If strType.Contains("Flush") = True And strPocket = "No Pocket(s)" Then
            ' For a flush sill with no pocket, the smaller side is raised to match the larger, so
            ' 3 and 2 become 3 and 3.
            If fSlideFrameLH > fSlideFrameRH Then
                fSlideFrameRH = fSlideFrameLH
            ElseIf fSlideFrameRH > fSlideFrameLH Then
                fSlideFrameLH = fSlideFrameRH
            End If
        End If

        If bAllStat = True And strNStackDirection = "Stack to Center" Then
            ' For an all-stationary unit stacking to center, a recessed sill sets both sides to 1.
            ' Otherwise both sides take (larger + 1) / 2, so LH 5 and RH 1 become 3 and 3, and
            ' equal sides stay as they are.
            If strType.Contains("Recessed") = True Then
                fSlideFrameLH = 1
                fSlideFrameRH = 1
            ElseIf fSlideFrameLH > fSlideFrameRH Then
                fSlideFrameRH = (fSlideFrameLH + 1) / 2
                fSlideFrameLH = fSlideFrameRH
            ElseIf fSlideFrameRH > fSlideFrameLH Then
                fSlideFrameLH = (fSlideFrameRH + 1) / 2
                fSlideFrameRH = fSlideFrameLH
            End If
        End If

        If Not fSlideFrameLH = 0 Then
            ' A zero count leaves the string holding the original layout answer (for LH and RH) or
            ' the single space (for top), so the lookups below see that text instead of "0".
            strLHTracks = CStr(fSlideFrameLH)
        End If
        If Not fSlideFrameRH = 0 Then
            strRHTracks = CStr(fSlideFrameRH)
        End If
        If Not fTopTrack = 0 Then
            strTopTracks = CStr(fTopTrack)
        End If

        If strType.Contains("Recessed") Then
            ' The sill code is the first key of all four track lookups. Any sill type without
            ' "Recessed" is priced as "F".
            strSill = "R"
        Else
            strSill = "F"
        End If

        '===Left and Right Pocket Chosen===
        'Both Sides = 2 | Left OR Right = 1 | No Pockets = 0
        If strPocket = "Pocket on Both Sides" Then
            fTotalPriceFT = 2
        ElseIf strPocket = "Pocket on Left - ISV" Or strPocket = "Pocket on Right" Then
            fTotalPriceFT = 1
        Else
            fTotalPriceFT = 0
        End If

        ' The top count keys the width-based lookups, the LH count the first height-based one, and
        ' the RH count the second. A pocketed side whose count is empty or "0" gets 1, and a
        ' both-sides pocket forces both of those keys to 1.
        strFSRHTracks = strTopTracks
        strFSLHTracks = strLHTracks

        If (strFSLHTracks = Nothing Or strFSLHTracks = "0") And (strPocket = "Pocket on Left - ISV" Or strPocket = "Pocket on Both Sides") Then
            strFSLHTracks = 1
        End If

        strFSContTracks = strRHTracks
        If (strFSContTracks = Nothing Or strFSContTracks = "0") And (strPocket = "Pocket on Right - ISV" Or strPocket = "Pocket on Both Sides") Then
            strFSContTracks = 1
        End If
        If strPocket = "Pocket on Both Sides" Then
            strFSLHTracks = 1
            strFSContTracks = 1
        End If

        '====Operable 
        If strFSRHTracks <> Nothing Then
            ' Each track lookup multiplies a price-book rate by a display dimension. Width-based
            ' results round to the nearest 0.05 and height-based ones to 0.1, so 7.17 × 9.00 =
            ' 64.53 becomes 64.5.
            ParticipantID = oWindow.LookupPricingAttr(strSill, "158", strFSRHTracks, "-", nPriceID)
            fPriceSlideFrameBase = ParticipantID * fDisplayTotalWidth
            fPriceSlideFrameBase = SharedLibrary.MathHelpers.Round(fPriceSlideFrameBase, 0.05, GeneralMath.RoundDirection.CDIR_Nearest)
        End If

        If (strFSLHTracks) <> Nothing Then
            ParticipantID = oWindow.LookupPricingAttr(strSill, "158", strFSLHTracks, "-", nPriceID)
            fPriceSlideFrameTrackBase = ParticipantID * fDisplayTotalheight
            fPriceSlideFrameTrackBase = SharedLibrary.MathHelpers.Round(fPriceSlideFrameTrackBase, 0.1, GeneralMath.RoundDirection.CDIR_Nearest)
        End If

        If (strFSContTracks) <> Nothing Then
            ParticipantID = oWindow.LookupPricingAttr(strSill, "158", strFSContTracks, "-", nPriceID)
            fPriceSlideFramePocket = ParticipantID * fDisplayTotalheight
            fPriceSlideFramePocket = SharedLibrary.MathHelpers.Round(fPriceSlideFramePocket, 0.1, GeneralMath.RoundDirection.CDIR_Nearest)
        End If

        If (strFSRHTracks) <> Nothing Then
            ' Uses the same top-track key and width as the first lookup, but with "161" and
            ' "True". This is the only component kept for a sill-only unit.
            ParticipantID = oWindow.LookupPricingAttr(strSill, "161", strFSRHTracks, "True", nPriceID)
            fPriceSlideFrameTrackPocket = ParticipantID * fDisplayTotalWidth
            fPriceSlideFrameTrackPocket = SharedLibrary.MathHelpers.Round(fPriceSlideFrameTrackPocket, 0.05, GeneralMath.RoundDirection.CDIR_Nearest)
        End If

        'Determine price per frame 
        ParticipantID = DataAccess.LookupPricingAttr("Lift\Slide Frame Base Charge 2017", "0", strOneRate, "", nPriceID)
        ' The base charge is keyed by the Pricing Lookup answer and applied once per panel wide
        ' with no dimension scaling, so 50 × 3 panels = 150.
        fTrackLinearFT = ParticipantID * fNumberOfPanelswide

        'Price Additional Strike for Pocket Door Window
        If strPocket <> Nothing AndAlso strPocket <> "No Pocket(s)" Then
            'Pricing for Jamb and Strike Costs
            ParticipantID = DataAccess.LookupPricingAttr("Lift\Slide Frame Pocket Charge 2017", "0", strOneRate, "", nPriceID)
            ' Any pocket answer other than empty or "No Pocket(s)" adds the pocket rate × height ×
            ' panels wide, rounded to 0.1, so 4 × 7.17 × 2 = 57.36 becomes 57.4.
            fFrameLinearFT = ParticipantID * fDisplayTotalheight
            fFrameLinearFT = fFrameLinearFT * fNumberOfPanelswide
            fFrameLinearFT = SharedLibrary.MathHelpers.Round(fFrameLinearFT, 0.1, GeneralMath.RoundDirection.CDIR_Nearest)
        End If

        If bOnlySill = False Then
            ' Full units sum all six components, and any skipped lookup contributes its initial
            ' zero.
            nTotalPriceAdj = fPriceSlideFrameTrackBase + fPriceSlideFramePocket + fPriceSlideFrameBase + fPriceSlideFrameTrackPocket + fTrackLinearFT + fFrameLinearFT
        Else
            nTotalPriceAdj = fPriceSlideFrameTrackPocket
        End If

        Return nTotalPriceAdj
    End Function
#End Region

End Class
