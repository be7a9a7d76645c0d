' Prices the extra stile and rail work on a transom and returns it as a Single rounded to the
' nearest 0.05. It reads unit answers from the given window, climbs to the top-level window for
' its sizes, and reads the per-side rail and stile answers from the first glass sub-unit. If the
' panel style mentions "Specify", each 4 9/16" member is priced as a lookup rate times its length
' in feet. Otherwise, a wide-stile style or Modify answer picks one of several lookups by door
' type, model and nominal size, and that price is then scaled by the number of sash. If neither
' path applies, the result is 0.
Option Explicit On

Imports ZALDETIA.Components
Imports TormeVex.CommonExtensions
Imports TormeVex.GeneralMath
Imports WeltaRia
Imports WeltaRia.PD_Ignite_Library
Imports WeltaRia.WindowClassLib.CommonConstants
Imports WeltaRia.CommonClass
Imports WeltaRia.DatabaseClass
Partial Public Class TaldaNix_2021
    Inherits WeltaRia.VSAPKLibrary

#Region "Transom Pricing"

    Private Function TransomStileRailPrice(ByVal ocommon As VSACommon, ByVal owindow As WeltaRia.Window) As Single
        Dim FC1totalwide_TR4 As Single = 0
        Dim FC1totalwide_B4 As Single = 0
        Dim FC1totalwide_S4 As Single = 0
        Dim SalesPricebyArea As Single = 0
        Dim FC1totalwide As Single = 0
        Dim nopricing As Single
        Dim SalesPrice As Single = 0

        Dim nosoftwarechoice As String
        Dim bookPrice As Single = 0

        Dim omainview As Window
        Dim oglasslist As WindowList
        Dim oglass As Window
        Dim Matl, MatClass, PriceBookTable, TransomSashnumber, panelstyle, unitmodel As String
        Dim seriesname, seriesIDname, ModifyWindow, rawheight, GlassType As String
        Dim pricebookid As Integer
        Dim transomheight As Single
        Dim SpecifyTopRail, SpecifyBottomRail, SpecifyLeftStile, SpecifyRightStile As String
        Dim FC1TransomsizeCaldryseal As Single
        Dim TopRailPrice, BottomRailPrice, LeftStilePrice, RightStilePrice As Single
        Dim Transomfc1sodm, TransomfcSODRail4 As Single
        Dim TransomfcSODRail, Transomfcsod As Single
        Dim cusm As WeltaRia.Dimension
        Dim TopBottomRail As String
        Dim transomfm As Single = 0
        Dim TranomstileTR4, TranomstileB4, TranomstileLstile, TranomstileRstile As Single
        Dim Changebottomrail, Changeleftstile, Changerightstile As Single
        Dim Changetopnail4, Changebottomrail4, Changeleftstile4, Changerightstile4 As Boolean
        Dim FC1transom_TR4sum, FC1transom_B4sum As Single
        Dim FC1wide_FTR4, FC1wide_FB4, FC1wide_LS4, FC1wide_RS4 As Single
        Dim transomOSMwidth, transomOSMheight As Single
        Dim boxsizeheightperft, boxsizeheight As Single

        Dim StickWW As Boolean
        Dim TopdaylightRail, BottomdaylightRail, leftdaylightRail, rightdaylightRail As Boolean
        Dim overwriteStiles, overwriteStilesDryseal As Boolean
        Dim LeftDryseal, RightDryseal As Boolean

        ' The price book id is taken once here and passed to every pricing lookup below, so all
        ' rates come from the same book.
        pricebookid = GetPriceBookID(owindow.LibraryObject)

        nosoftwarechoice = GetQuestionCurrentBackEndValue(owindow, "Unit", "Nominal Size", False, "")
        MatClass = GetQuestionCurrentBackEndValue(owindow, "Unit", "Sash Material", True, "")
        panelstyle = GetQuestionCurrentBackEndValue(owindow, "Unit", "Panel Style", True, "")
        unitmodel = GetQuestionCurrentBackEndValue(owindow, "Unit", "Model", True, "")
        GlassType = GetQuestionCurrentBackEndValue(owindow, "Glass", "Glass", True, "")
        PriceBookTable = GetQuestionCurrentBackEndValue(owindow, "Unit", "Pricing Lookup", False, "")
        Matl = owindow.SeriesName

        omainview = owindow
        ' Walks up ParentWindow until it reaches the root. The Modify dimension, the glass search,
        ' the custom size values and the height bracket all use this top-level window rather than
        ' owindow.
        Do Until omainview.ParentWindow Is Nothing
            omainview = omainview.ParentWindow
        Loop

        oglasslist = New WindowList
        For Each oglass In FindSubUnits(omainview, "Glass")
            oglasslist.Add(oglass)
        Next

        ' All four Specify answers come from the first glass sub-unit found under the root window,
        ' so at least one must exist for indexing at 0 to succeed.
        SpecifyTopRail = GetQuestionCurrentBackEndValue(oglasslist(0), "Unit", "Specify Top Rail", True, "")
        SpecifyBottomRail = GetQuestionCurrentBackEndValue(oglasslist(0), "Unit", "Specify Bottom Rail", True, "")
        SpecifyLeftStile = GetQuestionCurrentBackEndValue(oglasslist(0), "Unit", "Specify Left Stile", True, "")
        SpecifyRightStile = GetQuestionCurrentBackEndValue(oglasslist(0), "Unit", "Specify Right Stile", True, "")
        ModifyWindow = "No"
        ' ModifyWindow stays "No" unless the dimension exists, is visible, and has a visible
        ' current answer. Only then does its text take part in the wide-stile test.
        cusm = omainview.Dimensions("Modify Window Stiles and Rails")
        If Not cusm Is Nothing Then

            If cusm.Visible = True Then

                If Not cusm.CurrentAnswer Is Nothing Then

                    If cusm.CurrentAnswer.Visible = True Then
                        ModifyWindow = cusm.CurrentAnswer.ToString
                    End If

                End If
            End If
        End If

        seriesname = owindow.SeriesName
        seriesIDname = owindow.SeriesID
        TransomSashnumber = GetQuestionCurrentBackEndValue(owindow, "Unit", "Number of Sash in Transom Frame", True, "")

        TranomstileTR4 = 0
        Changebottomrail = 0
        Changeleftstile = 0
        Changerightstile = 0
        TranomstileB4 = 0
        TranomstileLstile = 0
        TranomstileRstile = 0
        TopRailPrice = 0
        BottomRailPrice = 0
        LeftStilePrice = 0
        FC1wide_FB4 = 0
        RightStilePrice = 0
        transomheight = 0
        FC1wide_FTR4 = 0
        Transomfc1sodm = 0
        Transomfcsod = 0
        FC1wide_LS4 = 0
        TransomfcSODRail = 0
        TransomfcSODRail4 = 0
        FC1wide_RS4 = 0
        TopdaylightRail = False
        BottomdaylightRail = False
        leftdaylightRail = False
        rightdaylightRail = False
        Changetopnail4 = False
        Changebottomrail4 = False
        Changeleftstile4 = False
        Changerightstile4 = False
        overwriteStiles = False
        nopricing = 0
        FC1TransomsizeCaldryseal = 0
        StickWW = False
        overwriteStilesDryseal = False
        LeftDryseal = False
        RightDryseal = False

        ' These custom values are computed on the root window. The OSM width prices the top and
        ' bottom rails, the OSM height prices the stiles, and the box size height per foot scales
        ' the wide-stile rates.
        transomOSMwidth = CSSharedFunctions.CustomValue("CalculateSashOSMWidth", ocommon, omainview)
        transomOSMheight = CSSharedFunctions.CustomValue("CalculateSashOSMHeight", ocommon, omainview)
        boxsizeheightperft = CSSharedFunctions.CustomValue("CalculateBoxSizeHeightPerFt", ocommon, omainview)
        boxsizeheight = CSSharedFunctions.CustomValue("CalculateBoxSizeHeight", ocommon, omainview)

        rawheight = ""
        ' Buckets the root height into a lookup key. For example, below 12 gives "12", exactly 12
        ' gives "16", 17 gives "18", and 24.5 gives "30". Only the inswing-profile lookup uses
        ' this key.
        If omainview.Height < 12.0 Then
            rawheight = "12"
        ElseIf omainview.Height <= 16.0 Then
            rawheight = "16"
        ElseIf omainview.Height <= 18.0 Then
            rawheight = "18"
        ElseIf omainview.Height <= 20.0 Then
            rawheight = "20"
        ElseIf omainview.Height <= 24.0 Then
            rawheight = "24"
        ElseIf omainview.Height > 24 Then
            rawheight = "30"
        End If

        ' Only this swinging-door transom flag steers the choice among the wide-stile lookups
        ' further down.
        Dim hasTransomStiledoor As Boolean = CC_IsSwingingDoorTransom(owindow)
        Dim hasTransomSlidingdoor As Boolean = CC_IsSlidingDoorTransom(owindow)
        Dim hasSlidingdoor As Boolean = CC_IsSlidingDoor(owindow)
        Dim hasSpRN As Boolean = CC_IsSpecialRadius(owindow)
        Dim incSash As Boolean = CC_IsSubUnitIncludedSash(owindow)

        ' The "Specify" test runs before the wide-stile test, so a Specify panel style is priced
        ' per member even when ModifyWindow says "Yes".
        If panelstyle.Contains("Specify") Then
            If SpecifyTopRail = "4 9/16""" Then Changetopnail4 = True
            If SpecifyBottomRail = "4 9/16""" Then Changebottomrail4 = True
            ' Stile answers match with Contains, while rail answers need an exact match. In this
            ' single-line If, both assignments after the colon happen only when the test is true.
            If SpecifyLeftStile.Contains("4 9/16""") Then LeftDryseal = True : Changeleftstile4 = True
            If SpecifyRightStile.Contains("4 9/16""") Then RightDryseal = True : Changerightstile4 = True

            If Changetopnail4 Then
                TopBottomRail = ""
                If SpecifyTopRail = "4 9/16""" Then
                    TopBottomRail = "TopRail4"
                    FC1transom_TR4sum = 1
                    ' The rail length factor is the rounded width divided by 12. For example, an
                    ' OSM width of 30 gives 2.5, and a rate of 8 then prices the top rail at 20.
                    FC1wide_FTR4 = SharedLibrary.MathHelpers.Round(transomOSMwidth, 2, RoundDirection.Nearest)
                    FC1transom_TR4sum = FC1wide_FTR4 / 12

                    TranomstileTR4 = DataAccess.LookupPricingAttr("Wide Stile P.F. - Transom 2017", "0", PriceBookTable, "", pricebookid)
                    If TopBottomRail.Contains("TopRail") Then TranomstileTR4 = TranomstileTR4 * FC1transom_TR4sum
                End If
            End If

            If Changebottomrail4 Then
                TopBottomRail = ""
                If SpecifyBottomRail = "4 9/16""" Then
                    TopBottomRail = "BottomRail4"
                End If
                FC1transom_TR4sum = 1
                ' The bottom rail reuses the same transom rate and the same width-based factor as
                ' the top rail.
                FC1wide_FB4 = SharedLibrary.MathHelpers.Round(transomOSMwidth, 2, RoundDirection.Nearest)
                FC1transom_TR4sum = FC1wide_FB4 / 12

                Changebottomrail = DataAccess.LookupPricingAttr("Wide Stile P.F. - Transom 2017", "0", PriceBookTable, "", pricebookid)
                If TopBottomRail.Contains("BottomRail") Then Changebottomrail = Changebottomrail * FC1transom_TR4sum
            End If


            If Changeleftstile4 Then
                TopBottomRail = ""
                FC1transom_B4sum = 1
                ' The stiles are priced along the OSM height instead of the width. For example, a
                ' height of 48 gives a factor of 4.
                FC1wide_LS4 = SharedLibrary.MathHelpers.Round(transomOSMheight, 2, RoundDirection.Nearest)
                FC1transom_B4sum = FC1wide_LS4 / 12
                If SpecifyLeftStile.Contains("4 9/16""") Then TopBottomRail = "Stiles4"

                Changeleftstile = DataAccess.LookupPricingAttr("Wide Stile P.F. - Transom 2017", "0", PriceBookTable, "", pricebookid)
                If TopBottomRail.Contains("Stile") Then Changeleftstile = Changeleftstile * FC1transom_B4sum
            End If
            If Changerightstile4 Then
                TopBottomRail = ""
                FC1transom_B4sum = 1
                FC1wide_RS4 = SharedLibrary.MathHelpers.Round(transomOSMheight, 2, RoundDirection.Nearest)
                FC1transom_B4sum = FC1wide_RS4 / 12
                If SpecifyRightStile.Contains("4 9/16""") Then TopBottomRail = "Stiles4"

                Changerightstile = DataAccess.LookupPricingAttr("Wide Stile P.F. - Transom 2017", "0", PriceBookTable, "", pricebookid)
                If TopBottomRail.Contains("Stile") Then Changerightstile = Changerightstile * FC1transom_B4sum
            End If

            If Not (overwriteStilesDryseal And StickWW And LeftDryseal And RightDryseal) Then
                ' Members that were not specified as 4 9/16" still hold their initial 0, so the
                ' sum includes only the changed rails and stiles.
                SalesPricebyArea = (TranomstileTR4 + Changebottomrail + Changeleftstile + Changerightstile)
                SalesPricebyArea = SharedLibrary.MathHelpers.Round(SalesPricebyArea, 0.05, RoundDirection.Nearest)
            Else
                If nosoftwarechoice <> "Oversized" Then
                    If owindow.Height <= 82.4375 Then
                        SalesPricebyArea = DataAccess.LookupPricingAttr("GA Wide Stile 6-6 or 6-8 height 2017", "0", seriesIDname, "", pricebookid)
                    ElseIf owindow.Height > 82.4375 Then
                        SalesPricebyArea = DataAccess.LookupPricingAttr("GA Wide Stile 8-0 height 2017", "0", seriesIDname, "", pricebookid)
                    End If
                End If
            End If

        ElseIf panelstyle = "Wide Stiles" Or ModifyWindow = "Wide Stiles" Or ModifyWindow = "Yes" Then
            If hasTransomStiledoor = False Then
                ' A non-swinging-door transom uses the per-foot transom rate, and it sets
                ' overwriteStiles so that the rate is scaled by the box height below.
                SalesPricebyArea = DataAccess.LookupPricingAttr("Wide Stile P.F. - Transom 2017", "0", PriceBookTable, "", pricebookid)
                overwriteStiles = True

            ElseIf hasTransomStiledoor = True And Not nosoftwarechoice = "Oversized" And Not unitmodel = "Match Inswing Door Profile" Then
                ' This branch is for a swinging-door transom that is not oversized and has another
                ' model. Its rate is keyed by series id and nominal size, and it is not scaled by
                ' height.
                SalesPricebyArea = DataAccess.LookupPricingAttr("XD Transom Wide Stile 2017", "0", seriesIDname, nosoftwarechoice, pricebookid)

            ElseIf hasTransomStiledoor = True And unitmodel = "Match Inswing Door Profile" Then
                ' The inswing-profile price is looked up by material and height bucket. When the
                ' size is oversized, an extra rate times the box height per foot is added.
                SalesPricebyArea = owindow.LookupPricingAttr(Matl, "46", rawheight, "-", pricebookid)
                If nosoftwarechoice = "Oversized" Then
                    SalesPricebyArea += owindow.LookupPricingAttr("Oversized", "46", "-", "-", pricebookid) * boxsizeheightperft
                End If
            ElseIf nosoftwarechoice = "Oversized" Then
                ' This branch is reached only for a swinging-door transom that is oversized and
                ' not the inswing profile. It falls back to the per-foot transom rate with height
                ' scaling.
                SalesPricebyArea = DataAccess.LookupPricingAttr("Wide Stile P.F. - Transom 2017", "0", PriceBookTable, "", pricebookid)
                overwriteStiles = True
            End If
            If overwriteStiles = True Then
                ' This multiplies the rate by the box height per foot and then doubles it. For
                ' example, a rate of 10 with a factor of 4 gives 80.
                SalesPricebyArea = SalesPricebyArea * boxsizeheightperft * 2
            End If
            ' The sash-count multiplier applies only on the wide-stile path. Any other answer,
            ' including a single sash, leaves the price unchanged.
            If TransomSashnumber = "2 Sash in 1 Frame" Then SalesPricebyArea = SalesPricebyArea * 2
            If TransomSashnumber = "3 Sash in 1 Frame" Then SalesPricebyArea = SalesPricebyArea * 3
            If TransomSashnumber = "4 Sash in 1 Frame" Then SalesPricebyArea = SalesPricebyArea * 4
        End If
        ' The final rounding to 0.05 also covers the wide-stile path. On the Specify path the
        ' value is already a multiple of 0.05, so rounding it again leaves it unchanged.
        SalesPricebyArea = SharedLibrary.MathHelpers.Round(SalesPricebyArea, 0.05, RoundDirection.Nearest)
        TransomStileRailPrice = SalesPricebyArea


    End Function

#End Region


End Class
