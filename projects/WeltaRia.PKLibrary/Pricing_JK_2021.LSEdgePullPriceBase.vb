' Prices lift-and-slide hardware options for a window: edge pulls, a panel collection finish and
' finger pulls. Each function climbs from the given window to its topmost ancestor, which is used
' for the old-2011-pricing-user check and, where needed, the per-side amounts. It then reads
' questionnaire answers from the window itself and decides whether the option applies. Next it
' looks up a unit price with DataAccess.LookupPricingAttr and the price book id, and scales it by
' a count or side amount. The three edge pull functions test separate answer combinations, and
' their results are independent of each other.
Imports WeltaRia
Imports System.Runtime.InteropServices

Partial Public Class Pricing_JK_2021
    Inherits VSAPKLibrary

#Region "Lift and Slide"


#Region "Improved hardware package for lift & slides (2023)"

#Region "Hardware - Lift-Slide WH & Edge Pull Price"

#Region "All slider"
    ''' <summary>
    ''' Charges one edge pull when the primary panel sits on a pocket side and its edge pull is Yes,
    ''' or when a single-sided pocket has the general Edge Pull answer Yes. Unlike the two functions
    ''' that follow, it does not check whether the window is a complete unit or a loose sash.
    ''' </summary>
    Private Function LSEdgePullPriceBase(ByVal oCommon As VSACommon, ByVal oWindow As Window) As Single

        Dim bOld2011PricingUser As Boolean
        Dim sApplyEdgePull As String = "No"
        Dim lEdgePullPrice As Single = 0.0
        Dim lOptionID As Integer
        Dim lPrice As Single = 0.0
        Dim oParentWindow As Window

        Dim sPocketType As String
        Dim sPrimaryPanelPosition As String
        Dim sEdgePull As String
        Dim sEdgePull_Primary As String
        Dim sEdgePull_Secondary As String

        'Look for parent window
        oParentWindow = oWindow
        ' Stops at the first window with no ParentWindow, so oParentWindow is the root even when
        ' oWindow is already the root.
        Do While Not oParentWindow.ParentWindow Is Nothing
            oParentWindow = oParentWindow.ParentWindow
        Loop

        sPocketType = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Pocket", True, "")
        sPrimaryPanelPosition = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Primary Panel", True, "")
        ' Only these two answers become "L" or "R". Any other value stays unchanged and so matches
        ' neither side test below.
        If sPrimaryPanelPosition = "Left Panel - ISV" Then
            sPrimaryPanelPosition = "L"
        ElseIf sPrimaryPanelPosition = "Right Panel - ISV" Then
            sPrimaryPanelPosition = "R"
        End If
        sEdgePull = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Hardware-Accessories", "Edge Pull", True, "")
        sEdgePull_Primary = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Hardware-Accessories", "Edge Pull - Primary Panel", True, "")
        sEdgePull_Secondary = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Hardware-Accessories", "Edge Pull - Secondary Panel", True, "")

        bOld2011PricingUser = CSSharedFunctions.CC_Old2011PricingUser(oParentWindow)

        ' And binds tighter than Or, so this reads (left pocket or both, and primary L) or (right
        ' pocket or both, and primary R), all And primary pull Yes. Example: "Pocket on Both
        ' Sides", "Right Panel - ISV" mapped to "R", primary pull "Yes" gives Yes.
        If ((sPocketType = "Pocket on Left - ISV" Or sPocketType = "Pocket on Both Sides") And sPrimaryPanelPosition = "L" Or
        (sPocketType = "Pocket on Right - ISV" Or sPocketType = "Pocket on Both Sides") And sPrimaryPanelPosition = "R") And
        sEdgePull_Primary = "Yes" Then

            sApplyEdgePull = "Yes"

        ElseIf ((sPocketType = "Pocket on Left - ISV" Or sPocketType = "Pocket on Right - ISV") And sEdgePull = "Yes") Then

            ' Reached only when the first test fails. "Pocket on Both Sides" never takes this
            ' path, and the primary panel position is not checked here.
            sApplyEdgePull = "Yes"

        End If

        If sApplyEdgePull = "Yes" Then

            ' The price book id is passed as the last key of every lookup in these functions.
            lOptionID = GetPriceBookID(oWindow.LibraryObject)
            If Not bOld2011PricingUser Then
                ' sApplyEdgePull is always "Yes" at this point, so the lookup always reads the
                ' "Yes" row under key "0".
                lPrice = DataAccess.LookupPricingAttr("Hardware - Lift-Slide Edge Pull 2017", "0", sApplyEdgePull, "", lOptionID)
            Else
                lPrice = DataAccess.LookupPricingAttr("Hardware - Lift-Slide Edge Pull 2017", "0", sApplyEdgePull, "", lOptionID)
            End If

        End If

        lEdgePullPrice = lPrice
        ' Only a positive price is returned. Otherwise the function ends without Return, and VB
        ' yields the Single default of 0.
        If lEdgePullPrice > 0F Then
            Return lEdgePullPrice
        End If

    End Function

#End Region


#Region "Hybrid slider & not-slider"
    ''' <summary>
    ''' Charges one edge pull for complete units and for loose sash that is also SUAll. It covers
    ''' three cases: both pulls chosen with the primary on a pocket side, exactly one pull chosen,
    ''' and a general pull with no pocket.
    ''' </summary>
    Private Function LSEdgePullPriceOne(ByVal oCommon As VSACommon, ByVal oWindow As Window) As Single

        Dim bCompleteUnit, bLooseSash, bSUAll, bOld2011PricingUser As Boolean
        Dim sApplyEdgePull As String = "No"
        Dim lEdgePullPrice As Single = 0.0
        Dim lOptionID As Integer
        Dim lPrice As Single = 0.0
        Dim oParentWindow As Window

        Dim sPocketType As String
        Dim sPrimaryPanelPosition As String
        Dim sEdgePull As String
        Dim sEdgePull_Primary As String
        Dim sEdgePull_Secondary As String

        'Look for parent window
        oParentWindow = oWindow
        Do While Not oParentWindow.ParentWindow Is Nothing
            oParentWindow = oParentWindow.ParentWindow
        Loop

        sPocketType = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Pocket", True, "")
        sPrimaryPanelPosition = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Primary Panel", True, "")
        If sPrimaryPanelPosition = "Left Panel - ISV" Then
            sPrimaryPanelPosition = "L"
        ElseIf sPrimaryPanelPosition = "Right Panel - ISV" Then
            sPrimaryPanelPosition = "R"
        End If
        sEdgePull = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Hardware-Accessories", "Edge Pull", True, "")
        sEdgePull_Primary = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Hardware-Accessories", "Edge Pull - Primary Panel", True, "")
        sEdgePull_Secondary = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Hardware-Accessories", "Edge Pull - Secondary Panel", True, "")

        bCompleteUnit = CSSharedFunctions.CC_IsCompleteUnit(oWindow)
        bLooseSash = CSSharedFunctions.CC_IsLooseSash(oWindow)
        bSUAll = CSSharedFunctions.CC_IsSUAll(oWindow)
        bOld2011PricingUser = CSSharedFunctions.CC_Old2011PricingUser(oParentWindow)
        ' Any other unit type skips every test, so lPrice stays 0.
        If bCompleteUnit Or (bLooseSash And bSUAll) Then


            ' True when both pulls are chosen and the primary panel is on a pocket side, left or
            ' right. The parentheses make both pull tests apply to each side.
            If sEdgePull_Secondary = "Yes" And ((sPocketType = "Pocket on Left - ISV" Or sPocketType = "Pocket on Both Sides") And sPrimaryPanelPosition = "L" Or
           (sPocketType = "Pocket on Right - ISV" Or sPocketType = "Pocket on Both Sides") And sPrimaryPanelPosition = "R") And
           sEdgePull_Primary = "Yes" Then

                sApplyEdgePull = "Yes"

            ElseIf (sEdgePull_Secondary = "Yes" And sEdgePull_Primary = "No" Or
           sEdgePull_Secondary = "No" And (sEdgePull_Primary = "Yes" And Not ((sPocketType = "Pocket on Left - ISV" Or sPocketType = "Pocket on Both Sides") And sPrimaryPanelPosition = "L" Or
                                           (sPocketType = "Pocket on Right - ISV" Or sPocketType = "Pocket on Both Sides") And sPrimaryPanelPosition = "R"))) Then

                ' The condition groups as (secondary Yes and primary No) or (secondary No, primary
                ' Yes and primary not on a pocket side). Both pulls Yes with the primary off the
                ' pocket side matches no branch here, because LSEdgePullPriceTwo prices that case.
                sApplyEdgePull = "Yes"

            ElseIf sEdgePull = "Yes" And sPocketType = "No Pocket(s)" Then
                ' Tried only after both panel-specific tests fail. It needs the exact pocket
                ' answer "No Pocket(s)".
                sApplyEdgePull = "Yes"
            End If

            ' The price is charged once whichever branch set the flag.
            If sApplyEdgePull = "Yes" Then

                lOptionID = GetPriceBookID(oWindow.LibraryObject)
                If Not bOld2011PricingUser Then
                    lPrice = DataAccess.LookupPricingAttr("Hardware - Lift-Slide Edge Pull 2017", "0", sApplyEdgePull, "", lOptionID)
                Else
                    lPrice = DataAccess.LookupPricingAttr("Hardware - Lift-Slide Edge Pull 2017", "0", sApplyEdgePull, "", lOptionID)
                End If

            End If

        End If

        lEdgePullPrice = lPrice
        If lEdgePullPrice > 0F Then
            Return lEdgePullPrice
        End If

    End Function
#End Region


#Region "Hybrid slider & slider"
    ''' <summary>
    ''' Prices the case that LSEdgePullPriceOne leaves out: both panel pulls Yes while the primary
    ''' panel is not on a pocket side. It charges two pulls.
    ''' </summary>
    Private Function LSEdgePullPriceTwo(ByVal oCommon As VSACommon, ByVal oWindow As Window) As Single

        Dim bCompleteUnit, bLooseSash, bSUAll, bOld2011PricingUser As Boolean
        Dim sApplyEdgePull As String = "No"
        Dim lEdgePullPrice As Single = 0.0
        Dim lOptionID As Integer
        Dim lPrice As Single = 0.0
        Dim oParentWindow As Window

        Dim sPocketType As String
        Dim sPrimaryPanelPosition As String
        Dim sEdgePull As String
        Dim sEdgePull_Primary As String
        Dim sEdgePull_Secondary As String

        'Look for parent window
        oParentWindow = oWindow
        Do While Not oParentWindow.ParentWindow Is Nothing
            oParentWindow = oParentWindow.ParentWindow
        Loop

        sPocketType = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Pocket", True, "")
        sPrimaryPanelPosition = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Primary Panel", True, "")
        If sPrimaryPanelPosition = "Left Panel - ISV" Then
            sPrimaryPanelPosition = "L"
        ElseIf sPrimaryPanelPosition = "Right Panel - ISV" Then
            sPrimaryPanelPosition = "R"
        End If
        sEdgePull_Primary = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Hardware-Accessories", "Edge Pull - Primary Panel", True, "")
        sEdgePull_Secondary = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Hardware-Accessories", "Edge Pull - Secondary Panel", True, "")

        bCompleteUnit = CSSharedFunctions.CC_IsCompleteUnit(oWindow)
        bLooseSash = CSSharedFunctions.CC_IsLooseSash(oWindow)
        bSUAll = CSSharedFunctions.CC_IsSUAll(oWindow)
        bOld2011PricingUser = CSSharedFunctions.CC_Old2011PricingUser(oParentWindow)
        If bCompleteUnit Or (bLooseSash And bSUAll) Then


            ' The Not wraps the whole side test. The Or inside still binds more loosely than each
            ' And, so any primary position other than L or R also passes.
            If sEdgePull_Secondary = "Yes" And sEdgePull_Primary = "Yes" _
            And Not ((sPocketType = "Pocket on Left - ISV" Or sPocketType = "Pocket on Both Sides") And sPrimaryPanelPosition = "L" _
            Or (sPocketType = "Pocket on Right - ISV" Or sPocketType = "Pocket on Both Sides") And sPrimaryPanelPosition = "R") Then

                sApplyEdgePull = "Yes"
            End If

            If sApplyEdgePull = "Yes" Then

                lOptionID = GetPriceBookID(oWindow.LibraryObject)
                If Not bOld2011PricingUser Then
                    lPrice = DataAccess.LookupPricingAttr("Hardware - Lift-Slide Edge Pull 2017", "0", sApplyEdgePull, "", lOptionID)
                Else
                    lPrice = DataAccess.LookupPricingAttr("Hardware - Lift-Slide Edge Pull 2017", "0", sApplyEdgePull, "", lOptionID)
                End If

            End If

        End If

        ' Doubled for the two panels. If the lookup returns 25, the result is 50. When no case
        ' applies, lPrice is 0 and the doubled value is still 0.
        lEdgePullPrice = lPrice * 2

        If lEdgePullPrice > 0F Then
            Return lEdgePullPrice
        End If
    End Function

#End Region


#End Region


#Region "Hardware - Lift-Slide Edge Pull per Panel Account for Direction (2023)"
#Region "Hardware - Lift-Slide Edge Pull per Panel"
    ''' <summary>
    ''' Charges one edge pull per panel, taken from the panel's own Apply Edge Pull answer. It
    ''' applies only to loose sash that is SUAll and never to complete units.
    ''' </summary>
    Private Function LSPanelEdgePullPrice(ByVal oCommon As VSACommon, ByVal oWindow As Window) As Single

        Dim bIsLooseSash, bIsSUAll, bOld2011PricingUser As Boolean
        Dim sApplyEdgePull As String
        Dim lEdgePullPanelPrice As Single = 0.0
        Dim lOptionID As Integer
        Dim lPrice As Single = 0.0
        Dim oParentWindow As Window


        'Look for parent window
        oParentWindow = oWindow
        Do While Not oParentWindow.ParentWindow Is Nothing
            oParentWindow = oParentWindow.ParentWindow
        Loop

        sApplyEdgePull = "Yes"
        lOptionID = GetPriceBookID(oWindow.LibraryObject)

        ' Overwrites the "Yes" set just above, so the answer from the window alone decides whether
        ' the pull is charged.
        sApplyEdgePull = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Hardware-Accessories", "Apply Edge Pull", True, "")

        bIsLooseSash = CSSharedFunctions.CC_IsLooseSash(oWindow)
        bIsSUAll = CSSharedFunctions.CC_IsSUAll(oWindow)
        bOld2011PricingUser = CSSharedFunctions.CC_Old2011PricingUser(oParentWindow)

        ' The = comparison binds tighter than And, so this is bIsLooseSash And (bIsSUAll = True).
        If bIsLooseSash And bIsSUAll = True Then
            If sApplyEdgePull = "Yes" Then

                If Not bOld2011PricingUser Then
                    lPrice = DataAccess.LookupPricingAttr("Hardware - Lift-Slide Edge Pull 2017", "0", sApplyEdgePull, "", lOptionID)
                Else
                    lPrice = DataAccess.LookupPricingAttr("Hardware - Lift-Slide Edge Pull 2017", "0", sApplyEdgePull, "", lOptionID)
                End If
            End If
        End If
        lEdgePullPanelPrice = lPrice
        If lEdgePullPanelPrice > 0F Then
            Return lEdgePullPanelPrice
        End If

    End Function

#End Region


#Region "Hardware - Lift-Slide Panel Collection"
    ''' <summary>
    ''' Charges the panel collection finish for the finish values Black and Champagne. The unit
    ''' price is multiplied by the root window's left and right amounts for complete or SUAll units,
    ''' and charged once for a loose sash that is not SUAll.
    ''' </summary>
    Private Function LSPanelCollectionPrice(ByVal oCommon As VSACommon, ByVal oWindow As Window) As Single

        Dim bCompleteUnit, bIsLooseSash, bIsSUAll, bOld2011PricingUser As Boolean
        Dim sPanelCollection, sApplyPanelCollection As String
        Dim lPanelCollectionPrice As Single = 0.0
        Dim lOptionID As Integer
        Dim lPrice As Single = 0.0
        Dim lPanelCollectionTotalPrice As Single = 0.0
        Dim lPanelCollectionLeftPrice As Single = 0.0
        Dim lPanelCollectionRightPrice As Single = 0.0
        Dim oParentWindow As Window

        Dim LeftAmt As Single = 0.0
        Dim RightAmt As Single = 0.0


        'Look for parent window
        oParentWindow = oWindow
        Do While Not oParentWindow.ParentWindow Is Nothing
            oParentWindow = oParentWindow.ParentWindow
        Loop

        sApplyPanelCollection = "No"
        lOptionID = GetPriceBookID(oWindow.LibraryObject)

        ' Both amounts come from custom values on the root window's ParentCommon, not on oWindow.
        ' They are read even when the finish does not apply.
        LeftAmt = CSSharedFunctions.CustomValue("ReturnLeftAmt", oParentWindow.ParentCommon, oParentWindow)
        RightAmt = CSSharedFunctions.CustomValue("ReturnRightAmt", oParentWindow.ParentCommon, oParentWindow)

        sPanelCollection = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Hardware-Accessories", "Panel Collection", True, "")

        bCompleteUnit = CSSharedFunctions.CC_IsCompleteUnit(oWindow)
        bIsLooseSash = CSSharedFunctions.CC_IsLooseSash(oWindow)
        bIsSUAll = CSSharedFunctions.CC_IsSUAll(oWindow)
        bOld2011PricingUser = CSSharedFunctions.CC_Old2011PricingUser(oParentWindow)

        ' Only these two exact finish names set the flag. Any other answer leaves lPrice at 0.
        If sPanelCollection = "Black" Or sPanelCollection = "Champagne" Then
            sApplyPanelCollection = "Yes"
        End If

        If sApplyPanelCollection = "Yes" Then
            ' The lookup runs before the unit-type check. Its result is discarded when neither
            ' unit branch below matches.
            If Not bOld2011PricingUser Then
                lPrice = DataAccess.LookupPricingAttr("Hardware - Lift-Slide Panel Collection 2017", "0", sApplyPanelCollection, "", lOptionID)
            Else
                lPrice = DataAccess.LookupPricingAttr("Hardware - Lift-Slide Panel Collection 2017", "0", sApplyPanelCollection, "", lOptionID)
            End If
        End If

        If bCompleteUnit Or (bIsLooseSash And bIsSUAll) Then

            ' Example: a unit price of 40 with LeftAmt 2 and RightAmt 1 gives 80 + 40 = 120.
            lPanelCollectionLeftPrice = lPrice * LeftAmt
            lPanelCollectionRightPrice = lPrice * RightAmt
            lPanelCollectionTotalPrice = lPanelCollectionLeftPrice + lPanelCollectionRightPrice

        ElseIf bIsLooseSash = True And bIsSUAll = False Then

            ' A loose sash that is not SUAll pays the unit price once, with no side amounts.
            lPanelCollectionTotalPrice = lPrice

        End If

        lPanelCollectionPrice = lPanelCollectionTotalPrice
        If lPanelCollectionPrice > 0F Then

            Return lPanelCollectionPrice

        End If


    End Function


#End Region


#Region "Hardware - Lift-Slide Finger Pull"
    ''' <summary>
    ''' Prices finger pulls for lift-and-slide windows only. Complete and SUAll units pay per chosen
    ''' pull, plus per-side amounts when several French panels open. A loose sash that is not SUAll
    ''' pays only for an exterior finger pull prep.
    ''' </summary>
    Private Function LSFingerPullPrice(ByVal oCommon As VSACommon, ByVal oWindow As Window) As Single

        Dim bIsSUAll, bIsCompleteUnit, bIsLooseSash, bIsLiftandSlide, bOld2011PricingUser As Boolean
        Dim bMultipleFrenchOpen As Boolean

        Dim lFingerPullPrice As Single = 0.0
        Dim lOptionID As Integer
        Dim lPrice As Single = 0.0
        Dim lLpriceL As Single = 0.0
        Dim lLpriceR As Single = 0.0

        Dim oParentWindow As Window

        Dim sApplyFingerPull As String = "Yes"
        Dim sPriceBook As String
        Dim sPanelFingerpull As String

        Dim LeftAmt As Single = 0.0
        Dim RightAmt As Single = 0.0

        Dim sPrimaryPanel As String
        Dim sFingerPull As String
        Dim sFingerPull_Primary As String
        Dim sFingerPull_Secondary As String
        Dim sExFingerPullPrep As String
        Dim sOilRubbed As String

        Dim lLeftPriceTotal As Single
        Dim lRightPriceTotal As Single

        Dim lLeftQty As Single
        Dim lRightQty As Single

        'Look for parent window
        oParentWindow = oWindow
        Do While Not oParentWindow.ParentWindow Is Nothing
            oParentWindow = oParentWindow.ParentWindow
        Loop

        sApplyFingerPull = "Yes"
        lOptionID = GetPriceBookID(oWindow.LibraryObject)
        lLpriceL = 0.0

        bIsLiftandSlide = CSSharedFunctions.CC_IsLiftandSlide(oWindow)
        ' Exit Function leaves the Single result at its default, so any window that is not
        ' lift-and-slide costs 0.
        If bIsLiftandSlide = False Then
            Exit Function
        End If

        ' These are read from the root window, as in LSPanelCollectionPrice. They are used only in
        ' the multiple-French-open additions.
        LeftAmt = CSSharedFunctions.CustomValue("ReturnLeftAmt", oParentWindow.ParentCommon, oParentWindow)
        RightAmt = CSSharedFunctions.CustomValue("ReturnRightAmt", oParentWindow.ParentCommon, oParentWindow)

        ' 2023 add
        sPrimaryPanel = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Primary Panel", True, "")
        sFingerPull = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Hardware-Accessories", "Finger Pull", True, "")
        sFingerPull_Primary = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Hardware-Accessories", "Finger Pull - Primary Panel", True, "")
        sFingerPull_Secondary = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Hardware-Accessories", "Finger Pull - Secondary Panel", True, "")
        sExFingerPullPrep = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Hardware-Accessories", "Exterior Finger Pull Prep", True, "")

        bMultipleFrenchOpen = CSSharedFunctions.CC_IsMultipleFrenchOpen(oWindow)
        bIsCompleteUnit = CSSharedFunctions.CC_IsCompleteUnit(oWindow)
        bIsLooseSash = CSSharedFunctions.CC_IsLooseSash(oWindow)
        bIsSUAll = CSSharedFunctions.CC_IsSUAll(oWindow)
        bOld2011PricingUser = CSSharedFunctions.CC_Old2011PricingUser(oParentWindow)

        ' This is passed as a lookup key, so old-2011 pricing users read the "Yes" price rows and
        ' everyone else reads the "No" rows.
        sPriceBook = "No"
        If bOld2011PricingUser = True Then
            sPriceBook = "Yes"
        End If
        ' 2023 add start

        If sFingerPull <> "" Then
            ' A single Finger Pull answer replaces the per-panel answers. It becomes the primary
            ' value, and the secondary value is cleared so that it no longer equals "None".
            sFingerPull_Primary = sFingerPull
            sFingerPull_Secondary = ""
        End If

        ' "Y" or "N" becomes the first lookup argument, so an oil-rubbed pull on either panel or
        ' the single pull picks the oil-rubbed rows.
        Select Case sFingerPull_Primary = "Oil Rubbed" Or sFingerPull_Secondary = "Oil Rubbed" Or sFingerPull = "Oil Rubbed"
            Case True
                sOilRubbed = "Y"
            Case Else
                sOilRubbed = "N"
        End Select
        ' 2023 add end


        If bIsCompleteUnit Or (bIsLooseSash And bIsSUAll) Then

            ' One pull is charged when exactly one panel answer is "None", or when the single
            ' Finger Pull answer was set. Only the exact text "None" counts as no pull.
            If ((sFingerPull_Primary <> "None" And sFingerPull_Secondary = "None") Or (sFingerPull_Primary = "None" And sFingerPull_Secondary <> "None") Or sFingerPull <> "") And Not bMultipleFrenchOpen Then
                lFingerPullPrice = DataAccess.LookupPricingAttr(sOilRubbed, "440", sPriceBook, "-", lOptionID)

            ElseIf sFingerPull_Primary <> "None" And sFingerPull_Secondary <> "None" And Not bMultipleFrenchOpen Then
                ' Two pulls are charged when neither panel answer is "None". Multiple French open
                ' units skip both of these branches and are priced only by the additions below.
                lFingerPullPrice = DataAccess.LookupPricingAttr(sOilRubbed, "440", sPriceBook, "-", lOptionID) * 2

            End If

            ' For French opening with the primary on the left, a primary pull adds price times
            ' LeftAmt. Only when there is no primary pull does a secondary pull add price times
            ' RightAmt. Example: price 30 with LeftAmt 2 adds 60.
            If bMultipleFrenchOpen And sPrimaryPanel = "Left Panel - ISV" And sFingerPull_Primary <> "None" Then
                lFingerPullPrice = lFingerPullPrice + (DataAccess.LookupPricingAttr(sOilRubbed, "440", sPriceBook, "-", lOptionID) * LeftAmt)

            ElseIf bMultipleFrenchOpen And sPrimaryPanel = "Left Panel - ISV" And sFingerPull_Secondary <> "None" Then
                lFingerPullPrice = lFingerPullPrice + (DataAccess.LookupPricingAttr(sOilRubbed, "440", sPriceBook, "-", lOptionID) * RightAmt)
            End If

            ' This mirrors the left case: a primary on the right adds price times RightAmt,
            ' otherwise a secondary pull adds price times LeftAmt. sPrimaryPanel is compared as
            ' full text because it is never mapped to L or R.
            If bMultipleFrenchOpen And sPrimaryPanel = "Right Panel - ISV" And sFingerPull_Primary <> "None" Then
                lFingerPullPrice = lFingerPullPrice + (DataAccess.LookupPricingAttr(sOilRubbed, "440", sPriceBook, "-", lOptionID) * RightAmt)

            ElseIf bMultipleFrenchOpen And sPrimaryPanel = "Right Panel - ISV" And sFingerPull_Secondary <> "None" Then
                lFingerPullPrice = lFingerPullPrice + (DataAccess.LookupPricingAttr(sOilRubbed, "440", sPriceBook, "-", lOptionID) * LeftAmt)
            End If

        ElseIf bIsLooseSash = True And bIsSUAll = False Then
            ' This uses its own lookup key "537" with the constant "Yes" flag. It ignores the
            ' finger pull answers and the oil-rubbed flag.
            If sExFingerPullPrep = "Yes" Then
                lFingerPullPrice = DataAccess.LookupPricingAttr(sApplyFingerPull, "537", sPriceBook, "-", lOptionID)
            End If
        End If

        ' A zero or negative total falls through to the Single default of 0.
        If lFingerPullPrice > 0F Then
            Return lFingerPullPrice

        End If

    End Function


#End Region


#End Region

#End Region
#End Region
End Class
