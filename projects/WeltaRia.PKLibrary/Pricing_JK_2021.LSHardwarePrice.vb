' Computes a hardware price for a multi-panel unit and returns one of three totals, chosen by the
' strReturn text. Order-wide values come from the top-level window, while sub-unit sizes, the
' hinging string, the primary panel side and the handle type come from the given window. Each
' panel gets a size class from its height and width, and a position code from its own hinging
' letter and its neighbours' letters. Panels with both are priced through the window's pricing
' lookup, and a separate handle price can be added to the unit total. Option Strict Off matters
' because several Object values are compared and multiplied through late binding.
Option Strict Off
Option Explicit On

Imports System.Math
Imports WeltaRia
Imports ZALDETIA.Framework
Imports System.Data.SqlClient
Imports WeltaRia.DataAccess

Partial Public Class Pricing_JK_2021
    Inherits VSAPKLibrary
    ''' <summary>
    ''' The result is built in fixed stages: gather inputs, classify up to ten panels by size, give
    ''' each panel a position code, add handle prices, then run whichever pricing blocks the unit
    ''' type selects. oCommon is passed only to the custom-value calls that fetch the side amounts.
    ''' strReturn is read only at the very end, so every lookup in the selected branches runs even
    ''' when the caller asks for a total that does not use it.
    ''' </summary>
    Private Function LSHardwarePrice(ByVal oCommon As VSACommon, ByVal oWindow As Window, ByVal strReturn As String) As Single
        ' Every use of these panel-selection flags is paired with bIsLooseSash. For a window that
        ' is not a loose sash they change nothing, and only bIsCompleteUnit and the panel count
        ' decide which panels are classified and coded.
        Dim bSUAll As Boolean, bSU1st As Boolean, bSU2nd As Boolean, bSU3rd As Boolean, bSU4th As Boolean
        Dim bSU5th As Boolean, bSU6th As Boolean, bSU7th As Boolean, bSU8th As Boolean, bSU9th As Boolean, bSU10th As Boolean
        ' bOld2011Pricing is read from the root window. strCustomerAppSetting carries it as "Yes"
        ' or "No" into the fourth key of each panel lookup. The handle lookups pass "-" in that
        ' place, so they ignore it.
        Dim bOld2011Pricing As Boolean
        Dim strCustomerAppSetting As String

        Dim CenterOpen As Boolean = False, CenterStat As Boolean = False, Center2PNL As Boolean = False
        Dim oRoot As Window
        ' This is the price book ID from the window's library object. It is the last argument of
        ' every lookup in this method, for panels and handles alike, so one unit can price
        ' differently under two price books.
        Dim iPriceBook As Integer
        ' These are the width and height of sub-units 1 to 10, taken by index from oSubUnit.
        ' Heights are compared with 102 and 132, and widths with 48, to pick a size class.
        Dim sngSU1Wide As Single, sngSU1High As Single
        Dim sngSU2Wide As Single, sngSU2High As Single
        Dim sngSU3Wide As Single, sngSU3High As Single
        Dim sngSU4Wide As Single, sngSU4High As Single
        Dim sngSU5Wide As Single, sngSU5High As Single
        Dim sngSU6Wide As Single, sngSU6High As Single
        Dim sngSU7Wide As Single, sngSU7High As Single
        Dim sngSU8Wide As Single, sngSU8High As Single
        Dim sngSU9Wide As Single, sngSU9High As Single
        Dim sngSU10Wide As Single, sngSU10High As Single
        ' varLeftAmt, varRightAmt and varStatAmt drive the handle pricing. Each is compared with 0
        ' and multiplied by a looked-up price, so whatever the custom value returns must convert
        ' to a number at run time.
        Dim varLeftAmt As Object
        Dim varRightAmt As Object
        Dim varStatAmt As Object
        Dim varActiveAmt As Object
        Dim varSULeftPattern As Object
        Dim varSURightPattern As Object
        Dim varSULeft1 As Object
        Dim varSULeft2 As Object
        Dim varSULeft3 As Object
        Dim varSULeft4 As Object
        Dim varSULeft5 As Object
        Dim varSULeft6 As Object
        Dim varSULeft7 As Object
        Dim varSULeft8 As Object
        ' These are the hinging letters for panel 1. varCur1 is its own letter and varNext1 is the
        ' letter on its right. varBlank1 is always "" when it is tested, since panel 1 has no
        ' letter to its left.
        Dim varBlank1, varCur1, varNext1 As Object
        ' For panels 2 to 9, varPrevN, varCurN and varNextN hold the letters at positions N-1, N
        ' and N+1. The Chk copies hold positions N-1 and N again, and the last-panel rules mix
        ' both names.
        Dim varPrev2, varCur2, varNext2, varPrevChk2, varCurChk2 As Object
        Dim varPrev3, varCur3, varNext3, varPrevChk3, varCurChk3 As Object
        Dim varPrev4, varCur4, varNext4, varPrevChk4, varCurChk4 As Object
        Dim varPrev5, varCur5, varNext5, varPrevChk5, varCurChk5 As Object
        Dim varPrev6, varCur6, varNext6, varPrevChk6, varCurChk6 As Object
        Dim varPrev7, varCur7, varNext7, varPrevChk7, varCurChk7 As Object
        Dim varPrev8, varCur8, varNext8, varPrevChk8, varCurChk8 As Object
        Dim varPrev9, varCur9, varNext9, varPrevChk9, varCurChk9 As Object
        ' Panel 10 has no next letter, so only positions 9 and 10 are kept.
        Dim varPrev10, varCur10 As Object
        ' sngLSHardwareActPrice collects the sLeadHandle lookups, sngLSHardwareFxdPrice the
        ' sActiveHandle lookups and sngLSHardwareStatPrice the sFixedHandle lookup. Their sum is
        ' sngLSHardwarePrice, which goes only into the unit total.
        Dim sngLSHardwarePrice As Single
        Dim sngLSHardwareActPrice As Single
        Dim sngLSHardwareFxdPrice As Single
        Dim sngLSHardwareStatPrice As Single
        ' This is the position code per panel, one letter from "A" to "G", used as the first key
        ' of the panel price lookup. It comes from the hinging letters around the panel, and for
        ' some letter combinations also from strPanelType.
        Dim strLeftPanelCode1 As String
        Dim strLeftPanelCode2 As String
        Dim strLeftPanelCode3 As String
        Dim strLeftPanelCode4 As String
        Dim strLeftPanelCode5 As String
        Dim strLeftPanelCode6 As String
        Dim strLeftPanelCode7 As String
        Dim strLeftPanelCode8 As String
        Dim strLeftPanelCode9 As String
        Dim strLeftPanelCode10 As String
        ' This is the size class per panel, "1" to "6", used as the third key of the panel price
        ' lookup.
        Dim strSash1 As String
        Dim strSash2 As String
        Dim strSash3 As String
        Dim strSash4 As String
        Dim strSash5 As String
        Dim strSash6 As String
        Dim strSash7 As String
        Dim strSash8 As String
        Dim strSash9 As String
        Dim strSash10 As String
        ' It is compared as exact text with "180 Inset Handle", so any other wording skips handle
        ' pricing and leaves the handle pieces at 0.
        Dim strHandleType As String
        ' This is the primary panel answer, shortened to "L" or "R" for the two known answers. It
        ' matters only where an "L" meets an "R" and for the "A" letter.
        Dim strPanelType As String
        Dim strPocketType As String
        Dim strLSPanelType As String

        ' These are the per-panel prices. They start at 0, so a panel without a lookup adds
        ' nothing to a sum. The three pricing blocks write into the same ten slots in turn.
        Dim sngPrice1 As Single = 0
        Dim sngPrice2 As Single = 0
        Dim sngPrice3 As Single = 0
        Dim sngPrice4 As Single = 0
        Dim sngPrice5 As Single = 0
        Dim sngPrice6 As Single = 0
        Dim sngPrice7 As Single = 0
        Dim sngPrice8 As Single = 0
        Dim sngPrice9 As Single = 0
        Dim sngPrice10 As Single = 0
        ' These are the sub-units of type typeSU under oWindow. Panel n is item n-1.
        Dim oSubUnit As WindowList

        ' This is the hinging answer. After the Specify Other substitution, position n of the
        ' string is the letter for panel n.
        Dim strUnitMounting As String
        ' A complete unit sends every classified panel through the unit pricing branch. A loose
        ' sash goes through that branch only when bSUAll is also set.
        Dim bIsCompleteUnit As Boolean
        Dim bIsLooseSash As Boolean
        ' These are the three possible results. Only one is returned, chosen by strReturn.
        Dim sngTotalLSHardwarePrice As Single, sngTotalLSHardwareChannelPrice As Single, sngTotalLSWheelPrice As Single
        ' This holds the "Number of Panels Wide" answer as a Single. It stays 0 when there is no
        ' parent window set or the question is missing. Then only the loose-sash half of each
        ' panel test below can select a panel.
        Dim lngPanelWide As Single

        sngTotalLSHardwarePrice = 0
        sngTotalLSHardwareChannelPrice = 0
        sngTotalLSWheelPrice = 0
        '---------------------------------------------------------
        oRoot = oWindow
        ' Order-wide settings are read from the top-level window: the 2011 pricing flag, the
        ' centre flags, and the left, right, stat and active amounts. Questions and sub-units are
        ' read from oWindow itself.
        Do While Not oRoot.ParentWindow Is Nothing
            ' Climbing stops at the first window with no parent, so for a top-level window oRoot
            ' stays equal to oWindow.
            oRoot = oRoot.ParentWindow
        Loop
        ' The ID is taken from oWindow rather than oRoot, so a child window's own library object
        ' decides the price book.
        iPriceBook = GetPriceBookID(oWindow.LibraryObject)

        ' A sub-unit that does not exist keeps these sizes. If such a panel is still classified,
        ' the tests below put it in class "6", since 9999999 is over 132 high and over 48 wide.
        sngSU1Wide = 9999999#
        sngSU1High = 9999999#
        sngSU2Wide = 9999999#
        sngSU2High = 9999999#
        sngSU3Wide = 9999999#
        sngSU3High = 9999999#
        sngSU4Wide = 9999999#
        sngSU4High = 9999999#
        sngSU5Wide = 9999999#
        sngSU5High = 9999999#
        sngSU6Wide = 9999999#
        sngSU6High = 9999999#
        sngSU7Wide = 9999999#
        sngSU7High = 9999999#
        sngSU8Wide = 9999999#
        sngSU8High = 9999999#
        sngSU9Wide = 9999999#
        sngSU9High = 9999999#
        sngSU10Wide = 9999999#
        sngSU10High = 9999999#

        ' Empty means the panel is not priced. A panel is looked up only when both its position
        ' code and its size class are non-empty, so a panel that no rule matches adds nothing.
        strLeftPanelCode1 = ""
        strLeftPanelCode2 = ""
        strLeftPanelCode3 = ""
        strLeftPanelCode4 = ""
        strLeftPanelCode5 = ""
        strLeftPanelCode6 = ""
        strLeftPanelCode7 = ""
        strLeftPanelCode8 = ""
        strLeftPanelCode9 = ""
        strLeftPanelCode10 = ""
        strSash1 = ""
        strSash2 = ""
        strSash3 = ""
        strSash4 = ""
        strSash5 = ""
        strSash6 = ""
        strSash7 = ""
        strSash8 = ""
        strSash9 = ""
        strSash10 = ""

        ' When lngPanelWide stays 0, every position-code test depends on its loose-sash half. A
        ' complete unit then gets no codes at all and its unit total is the handle price alone.
        If Not oWindow.ParentWindowset Is Nothing Then
            If Not oWindow.ParentWindowset.LayoutQuestions("Number of Panels Wide") Is Nothing Then
                ' The panel blocks compare this with whole numbers using >= n and = n. A
                ' fractional value would run every panel up to it with the middle-panel rules and
                ' none with the last-panel rules.
                lngPanelWide = oWindow.ParentWindowset.LayoutQuestions("Number of Panels Wide").CurrentFloatValue
            End If
        End If
        ' These flags choose the pricing branch. A complete unit or a loose sash with every panel
        ' (bSUAll) uses one branch. A loose sash with particular panels (bSU1st to bSU10th) uses
        ' the other.
        bIsCompleteUnit = CSSharedFunctions.CC_IsCompleteUnit(oWindow)
        bIsLooseSash = CSSharedFunctions.CC_IsLooseSash(oWindow)
        bSUAll = CSSharedFunctions.CC_IsSUAll(oWindow)
        ' Each of these flags is tested only in its own panel's blocks, so setting one does not
        ' change how any other panel is classified or coded.
        bSU1st = CSSharedFunctions.CC_IsSU1st(oWindow)
        bSU2nd = CSSharedFunctions.CC_IsSU2nd(oWindow)
        bSU3rd = CSSharedFunctions.CC_IsSU3rd(oWindow)
        bSU4th = CSSharedFunctions.CC_IsSU4th(oWindow)
        bSU5th = CSSharedFunctions.CC_IsSU5th(oWindow)
        bSU6th = CSSharedFunctions.CC_IsSU6th(oWindow)
        bSU7th = CSSharedFunctions.CC_IsSU7th(oWindow)
        bSU8th = CSSharedFunctions.CC_IsSU8th(oWindow)
        bSU9th = CSSharedFunctions.CC_IsSU9th(oWindow)
        bSU10th = CSSharedFunctions.CC_IsSU10th(oWindow)


        ' The flag becomes the text "Yes" or "No" because it is passed as the fourth key of every
        ' per-panel price lookup.
        bOld2011Pricing = CSSharedFunctions.CC_Old2011PricingUser(oRoot)
        ' The default is "No". Only an explicit True from the helper turns it into "Yes".
        strCustomerAppSetting = "No"
        If bOld2011Pricing = True Then strCustomerAppSetting = "Yes"

        If CSSharedFunctions.CC_IsCenterOpen(oRoot) = True Then
            CenterOpen = True
        End If
        If CSSharedFunctions.CC_IsCenterStat(oRoot) = True Then
            CenterStat = True
        End If

        'Hinging (Glide, Sliding, etc)
        strUnitMounting = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Hinging", True, "")

        'Pocket  Full Pocket  None  Pocket with pocket track
        strPocketType = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Pocket", True, "")

        'THIS VALUE IS THE CODE VALUE OF THE PRIMARY PANEL, NOT THE HANDLES.
        strPanelType = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Primary Panel", True, "")

        ' Only these two answers are shortened. Any other answer stays as it is and matches none
        ' of the "L"/"R" tests below, so rules that need strPanelType fall through.
        If strPanelType = "Left Panel - ISV" Then
            ' For example, "Left Panel - ISV" becomes "L". A differently worded answer keeps its
            ' full text and fails every "L" and "R" comparison against strPanelType.
            strPanelType = "L"
        ElseIf strPanelType = "Right Panel - ISV" Then
            strPanelType = "R"
        End If

        ' Handle pricing further down applies only when this is exactly "180 Inset Handle".
        strHandleType = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Hardware-Accessories", "Door Handle Type", True, "")

        strLSPanelType = CSSharedFunctions.CustomString("ReturnLSPanelType", Nothing, oWindow)

        ' "Specify Other" is replaced by the ReturnLSUnitHinging custom string. From here on,
        ' strUnitMounting is read as one letter per panel, panel 1 first.
        If strUnitMounting = "Specify Other" Then
            ' The substitute string is built with oWindow.ParentCommon, not with the oCommon
            ' argument, so it follows the window's own common object.
            strUnitMounting = CSSharedFunctions.CustomString("ReturnLSUnitHinging", oWindow.ParentCommon, oWindow)
        End If

        ' Sub-units are taken in the order GetByType returns them. Index 0 is panel 1 and index 9
        ' is panel 10, and any sub-units beyond ten are ignored.
        oSubUnit = oWindow.SubUnits.GetByType(SubUnitTypes.typeSU)

        ' Each Count guard keeps the indexer within the list. A unit with 3 sub-units fills panels
        ' 1 to 3 and leaves panels 4 to 10 at 9999999.
        If oSubUnit.Count > 0 Then
            sngSU1Wide = oSubUnit(0).Width
            sngSU1High = oSubUnit(0).Height
        End If

        If oSubUnit.Count > 1 Then
            sngSU2Wide = oSubUnit(1).Width
            sngSU2High = oSubUnit(1).Height
        End If

        If oSubUnit.Count > 2 Then
            sngSU3Wide = oSubUnit(2).Width
            sngSU3High = oSubUnit(2).Height
        End If

        If oSubUnit.Count > 3 Then
            sngSU4Wide = oSubUnit(3).Width
            sngSU4High = oSubUnit(3).Height
        End If

        If oSubUnit.Count > 4 Then
            sngSU5Wide = oSubUnit(4).Width
            sngSU5High = oSubUnit(4).Height
        End If
        If oSubUnit.Count > 5 Then
            sngSU6Wide = oSubUnit(5).Width
            sngSU6High = oSubUnit(5).Height
        End If
        If oSubUnit.Count > 6 Then
            sngSU7Wide = oSubUnit(6).Width
            sngSU7High = oSubUnit(6).Height
        End If

        If oSubUnit.Count > 7 Then
            sngSU8Wide = oSubUnit(7).Width
            sngSU8High = oSubUnit(7).Height
        End If

        If oSubUnit.Count > 8 Then
            sngSU9Wide = oSubUnit(8).Width
            sngSU9High = oSubUnit(8).Height
        End If

        If oSubUnit.Count > 9 Then
            sngSU10Wide = oSubUnit(9).Width
            sngSU10High = oSubUnit(9).Height
        End If

        ' These come back as Object and are used in numeric comparisons and arithmetic below,
        ' which relies on Option Strict Off and late binding.
        varLeftAmt = CSSharedFunctions.CustomValue("ReturnLeftAmt", oCommon, oRoot)

        varRightAmt = CSSharedFunctions.CustomValue("ReturnRightAmt", oCommon, oRoot)

        varStatAmt = CSSharedFunctions.CustomValue("ReturnStatAmt", oCommon, oRoot)

        varActiveAmt = CSSharedFunctions.CustomValue("ReturnActiveAmt", oCommon, oRoot)

        varSULeftPattern = Mid(strUnitMounting, 1, 1)
        varSURightPattern = Mid(strUnitMounting, 2, 1)
        varSULeft1 = Mid(strUnitMounting, 3, 1)
        varSULeft2 = Mid(strUnitMounting, 4, 1)
        varSULeft3 = Mid(strUnitMounting, 5, 1)
        varSULeft4 = Mid(strUnitMounting, 6, 1)
        varSULeft5 = Mid(strUnitMounting, 7, 1)
        varSULeft6 = Mid(strUnitMounting, 8, 1)
        varSULeft7 = Mid(strUnitMounting, 9, 1)
        varSULeft8 = Mid(strUnitMounting, 10, 1)


        ' And binds tighter than Or in VB, so this reads (Count > 0 And (complete unit Or loose
        ' sash with all panels)) Or (loose sash And (first panel selected Or one panel wide)).
        ' Only the first half checks Count. The loose-sash half can classify panel 1 with no
        ' sub-unit, and it then keeps the 9999999 sizes.
        If oSubUnit.Count > 0 And (bIsCompleteUnit Or (bIsLooseSash And bSUAll)) Or (bIsLooseSash And (bSU1st Or lngPanelWide = 1)) Then
            ' The order of the tests matters. A height of exactly 102 meets the first pair and
            ' gets class 1 or 2, never 3 or 4. Height bands are up to 102, over 102 to 132, and
            ' over 132. A width up to 48 gives the odd class and over 48 the even one. Examples:
            ' 96 high by 36 wide is "1", 110 by 60 is "4", 140 by 40 is "5".
            If sngSU1High <= 102 And sngSU1Wide <= 48 Then
                strSash1 = "1"
            ElseIf sngSU1High <= 102 And sngSU1Wide > 48 Then
                strSash1 = "2"
            ElseIf (sngSU1High >= 102 And sngSU1High <= 132) And sngSU1Wide <= 48 Then
                strSash1 = "3"
            ElseIf (sngSU1High >= 102 And sngSU1High <= 132) And sngSU1Wide > 48 Then
                strSash1 = "4"
            ElseIf sngSU1High > 132 And sngSU1Wide <= 48 Then
                strSash1 = "5"
            ElseIf sngSU1High > 132 And sngSU1Wide > 48 Then
                strSash1 = "6"
            End If
        End If

        ' This is the same classification for the second sub-unit. With the same precedence, a
        ' loose sash selects this panel only through bSU2nd.
        If oSubUnit.Count > 1 And (bIsCompleteUnit Or (bIsLooseSash And bSUAll)) Or (bIsLooseSash And bSU2nd) Then
            If sngSU2High <= 102 And sngSU2Wide <= 48 Then
                strSash2 = "1"
            ElseIf sngSU2High <= 102 And sngSU2Wide > 48 Then
                strSash2 = "2"
            ElseIf (sngSU2High >= 102 And sngSU2High <= 132) And sngSU2Wide <= 48 Then
                strSash2 = "3"
            ElseIf (sngSU2High >= 102 And sngSU2High <= 132) And sngSU2Wide > 48 Then
                strSash2 = "4"
            ElseIf sngSU2High > 132 And sngSU2Wide <= 48 Then
                strSash2 = "5"
            ElseIf sngSU2High > 132 And sngSU2Wide > 48 Then
                strSash2 = "6"
            End If
        End If

        ' Panels 3 to 10 repeat the panel 1 classification. Keep the 102, 132 and 48 limits the
        ' same in every copy.
        If oSubUnit.Count > 2 And (bIsCompleteUnit Or (bIsLooseSash And bSUAll)) Or (bIsLooseSash And bSU3rd) Then
            ' For panel 3, a panel 120 high by 48 wide fails both tests that need 102 or less. It
            ' meets the 102 to 132 band with a width not over 48, so it gets "3".
            If sngSU3High <= 102 And sngSU3Wide <= 48 Then
                strSash3 = "1"
            ElseIf sngSU3High <= 102 And sngSU3Wide > 48 Then
                strSash3 = "2"
            ElseIf (sngSU3High >= 102 And sngSU3High <= 132) And sngSU3Wide <= 48 Then
                strSash3 = "3"
            ElseIf (sngSU3High >= 102 And sngSU3High <= 132) And sngSU3Wide > 48 Then
                strSash3 = "4"
            ElseIf sngSU3High > 132 And sngSU3Wide <= 48 Then
                strSash3 = "5"
            ElseIf sngSU3High > 132 And sngSU3Wide > 48 Then
                strSash3 = "6"
            End If
        End If

        ' On the complete-unit path, panel 4 needs a fourth sub-unit. For example, 132 high by 49
        ' wide gives "4", because 132 is still inside the middle band and 49 is over 48.
        If oSubUnit.Count > 3 And (bIsCompleteUnit Or (bIsLooseSash And bSUAll)) Or (bIsLooseSash And bSU4th) Then
            If sngSU4High <= 102 And sngSU4Wide <= 48 Then
                strSash4 = "1"
            ElseIf sngSU4High <= 102 And sngSU4Wide > 48 Then
                strSash4 = "2"
            ElseIf (sngSU4High >= 102 And sngSU4High <= 132) And sngSU4Wide <= 48 Then
                strSash4 = "3"
            ElseIf (sngSU4High >= 102 And sngSU4High <= 132) And sngSU4Wide > 48 Then
                strSash4 = "4"
            ElseIf sngSU4High > 132 And sngSU4Wide <= 48 Then
                strSash4 = "5"
            ElseIf sngSU4High > 132 And sngSU4Wide > 48 Then
                strSash4 = "6"
            End If
        End If

        ' For panel 5, 133 high by 48 wide gives "5". A height just over 132 moves a panel to the
        ' top band, and its width only picks odd or even.
        If oSubUnit.Count > 4 And (bIsCompleteUnit Or (bIsLooseSash And bSUAll)) Or (bIsLooseSash And bSU5th) Then
            If sngSU5High <= 102 And sngSU5Wide <= 48 Then
                strSash5 = "1"
            ElseIf sngSU5High <= 102 And sngSU5Wide > 48 Then
                strSash5 = "2"
            ElseIf (sngSU5High >= 102 And sngSU5High <= 132) And sngSU5Wide <= 48 Then
                strSash5 = "3"
            ElseIf (sngSU5High >= 102 And sngSU5High <= 132) And sngSU5Wide > 48 Then
                strSash5 = "4"
            ElseIf sngSU5High > 132 And sngSU5Wide <= 48 Then
                strSash5 = "5"
            ElseIf sngSU5High > 132 And sngSU5Wide > 48 Then
                strSash5 = "6"
            End If
        End If

        ' For panel 6, 102 high by 100 wide gives "2", because the lowest band includes 102
        ' itself.
        If oSubUnit.Count > 5 And (bIsCompleteUnit Or (bIsLooseSash And bSUAll)) Or (bIsLooseSash And bSU6th) Then
            If sngSU6High <= 102 And sngSU6Wide <= 48 Then
                strSash6 = "1"
            ElseIf sngSU6High <= 102 And sngSU6Wide > 48 Then
                strSash6 = "2"
            ElseIf (sngSU6High >= 102 And sngSU6High <= 132) And sngSU6Wide <= 48 Then
                strSash6 = "3"
            ElseIf (sngSU6High >= 102 And sngSU6High <= 132) And sngSU6Wide > 48 Then
                strSash6 = "4"
            ElseIf sngSU6High > 132 And sngSU6Wide <= 48 Then
                strSash6 = "5"
            ElseIf sngSU6High > 132 And sngSU6Wide > 48 Then
                strSash6 = "6"
            End If
        End If

        ' For panel 7, a height and width of 0 pass both of the first tests, so the class is "1".
        If oSubUnit.Count > 6 And (bIsCompleteUnit Or (bIsLooseSash And bSUAll)) Or (bIsLooseSash And bSU7th) Then
            If sngSU7High <= 102 And sngSU7Wide <= 48 Then
                strSash7 = "1"
            ElseIf sngSU7High <= 102 And sngSU7Wide > 48 Then
                strSash7 = "2"
            ElseIf (sngSU7High >= 102 And sngSU7High <= 132) And sngSU7Wide <= 48 Then
                strSash7 = "3"
            ElseIf (sngSU7High >= 102 And sngSU7High <= 132) And sngSU7Wide > 48 Then
                strSash7 = "4"
            ElseIf sngSU7High > 132 And sngSU7Wide <= 48 Then
                strSash7 = "5"
            ElseIf sngSU7High > 132 And sngSU7Wide > 48 Then
                strSash7 = "6"
            End If
        End If

        ' For panel 8, sizes are compared as Single values, so 101.5 high by 48.5 wide gives "2".
        If oSubUnit.Count > 7 And (bIsCompleteUnit Or (bIsLooseSash And bSUAll)) Or (bIsLooseSash And bSU8th) Then
            If sngSU8High <= 102 And sngSU8Wide <= 48 Then
                strSash8 = "1"
            ElseIf sngSU8High <= 102 And sngSU8Wide > 48 Then
                strSash8 = "2"
            ElseIf (sngSU8High >= 102 And sngSU8High <= 132) And sngSU8Wide <= 48 Then
                strSash8 = "3"
            ElseIf (sngSU8High >= 102 And sngSU8High <= 132) And sngSU8Wide > 48 Then
                strSash8 = "4"
            ElseIf sngSU8High > 132 And sngSU8Wide <= 48 Then
                strSash8 = "5"
            ElseIf sngSU8High > 132 And sngSU8Wide > 48 Then
                strSash8 = "6"
            End If
        End If

        If oSubUnit.Count > 8 And (bIsCompleteUnit Or (bIsLooseSash And bSUAll)) Or (bIsLooseSash And bSU9th) Then
            If sngSU9High <= 102 And sngSU9Wide <= 48 Then
                strSash9 = "1"
            ElseIf sngSU9High <= 102 And sngSU9Wide > 48 Then
                strSash9 = "2"
            ElseIf (sngSU9High >= 102 And sngSU9High <= 132) And sngSU9Wide <= 48 Then
                strSash9 = "3"
            ElseIf (sngSU9High >= 102 And sngSU9High <= 132) And sngSU9Wide > 48 Then
                strSash9 = "4"
            ElseIf sngSU9High > 132 And sngSU9Wide <= 48 Then
                strSash9 = "5"
            ElseIf sngSU9High > 132 And sngSU9Wide > 48 Then
                strSash9 = "6"
            End If
        End If

        If oSubUnit.Count > 9 And (bIsCompleteUnit Or (bIsLooseSash And bSUAll)) Or (bIsLooseSash And bSU10th) Then
            If sngSU10High <= 102 And sngSU10Wide <= 48 Then
                strSash10 = "1"
            ElseIf sngSU10High <= 102 And sngSU10Wide > 48 Then
                strSash10 = "2"
            ElseIf (sngSU10High >= 102 And sngSU10High <= 132) And sngSU10Wide <= 48 Then
                strSash10 = "3"
            ElseIf (sngSU10High >= 102 And sngSU10High <= 132) And sngSU10Wide > 48 Then
                strSash10 = "4"
            ElseIf sngSU10High > 132 And sngSU10Wide <= 48 Then
                strSash10 = "5"
            ElseIf sngSU10High > 132 And sngSU10Wide > 48 Then
                strSash10 = "6"
            End If
        End If

        ' Character n of strUnitMounting is panel n, character n-1 is the panel on its left, and
        ' n+1 is the one on its right. Mid returns "" past the end of the string, so the last
        ' panel's right neighbour is "". The same And/Or precedence as in the size tests applies
        ' to this condition.
        If lngPanelWide >= 1 And (bIsCompleteUnit Or (bIsLooseSash And bSUAll)) Or (bIsLooseSash And (bSU1st Or lngPanelWide = 1)) Then
            ' varBlank1 is reset each time this block runs. Only the last rule reads it, and there
            ' it always equals "".
            varBlank1 = ""
            ' Mid returns "" when the string is shorter than the position asked for, so a
            ' one-letter hinging gives varNext1 = "".
            varCur1 = Mid(strUnitMounting, 1, 1)
            varNext1 = Mid(strUnitMounting, 2, 1)
            ' A hinging of just "L" or "R" is tested on the whole string before the per-letter
            ' rules, and it always gives "A".
            If strUnitMounting = "L" Or strUnitMounting = "R" Then
                ' For example, a one-panel unit hinged "L" gets "A" here. Without this test it
                ' would get no code, because every "L" and "R" rule below needs a letter on its
                ' right.
                strLeftPanelCode1 = "A"
            ElseIf varCur1 = "S" And (varNext1 = "S" Or varNext1 = "L") Then
                ' For example, "SS" and "SL" give panel 1 "G". "SR" gives "F" on the next test.
                strLeftPanelCode1 = "G"
            ElseIf varCur1 = "S" And varNext1 = "R" Then
                strLeftPanelCode1 = "F"
            ElseIf varCur1 = "L" And varNext1 = "L" Then
                ' For example, "LL" gives panel 1 "D". An "L" followed by "S" gives "A" on the
                ' next test.
                strLeftPanelCode1 = "D"
            ElseIf varCur1 = "L" And (varNext1 = "S" Or (varNext1 = "R" And strPanelType = "L")) Then
                ' For "LR", the primary panel decides. strPanelType "L" gives "A" here and "R"
                ' gives "B" below. Any other value leaves panel 1 without a code, so it is not
                ' priced.
                strLeftPanelCode1 = "A"
            ElseIf varCur1 = "L" And (varNext1 = "R" And strPanelType = "R") Then
                strLeftPanelCode1 = "B"
            ElseIf varCur1 = "R" And (varNext1 = "A" Or varNext1 = "L") Then
                ' For example, "RL" and "RA" give "C". "RS" and "RR" give "A" on the next test.
                strLeftPanelCode1 = "C"
            ElseIf varCur1 = "R" And (varNext1 = "S" Or varNext1 = "R") Then
                strLeftPanelCode1 = "A"
            ElseIf varCur1 = "S" And (varBlank1 = "" And varNext1 = "") Then
                ' Only an "S" with nothing after it reaches this rule, since the earlier "S" rules
                ' take an "S" followed by "S", "L" or "R". For example, a hinging of just "S"
                ' gives "E".
                strLeftPanelCode1 = "E"
            End If
        End If

        ' From panel 2 to panel 9, each panel has two rule sets. When panel n is not the last
        ' (lngPanelWide <> n), its code depends on its left, own and right letters. When it is the
        ' last (lngPanelWide = n), only its left and own letters count. Exactly one set runs for a
        ' whole-number panel count.
        If lngPanelWide >= 2 And (bIsCompleteUnit Or (bIsLooseSash And bSUAll)) Or (bIsLooseSash And bSU2nd) Then
            ' Panel 2 reads positions 1, 2 and 3. With exactly two panels, position 3 is empty and
            ' only the last-panel rules below use these values.
            varPrev2 = Mid(strUnitMounting, 1, 1)
            varCur2 = Mid(strUnitMounting, 2, 1)
            varNext2 = Mid(strUnitMounting, 3, 1)
            ' The Chk copies read the same characters as varPrev2 and varCur2, so the two names
            ' are interchangeable in the tests below. The same holds for panels 3 to 9.
            varPrevChk2 = Mid(strUnitMounting, 1, 1)
            varCurChk2 = Mid(strUnitMounting, 2, 1)
            ' For a loose sash selected by bSU2nd while lngPanelWide is 0, this middle set runs
            ' because 0 <> 2, and the last-panel set is skipped.
            If lngPanelWide <> 2 Then
                ' Middle-panel rules, first match wins. "S" gives "E" after "S" or "R" with "S" or
                ' "L" next, and "F" between "S" and "R" or between "L" and "S". "L" or "R" give
                ' "A", "B" or "D", and strPanelType decides only when "L" sits next to "R".
                ' Combinations not listed leave the code empty, so that panel is not priced.
                If varCur2 = "S" And varPrev2 = "S" And (varNext2 = "S" Or varNext2 = "L") Then
                    ' For example, "SSL" gives panel 2 "E". Panel 1 is "G" and panel 3 is "A", so
                    ' that three-panel unit prices as G, E, A.
                    strLeftPanelCode2 = "E"
                ElseIf varCur2 = "S" And (varPrev2 = "S" And varNext2 = "R") Then
                    strLeftPanelCode2 = "F"
                ElseIf varCur2 = "S" And (varPrev2 = "L" And varNext2 = "S") Then
                    strLeftPanelCode2 = "F"
                ElseIf varCur2 = "S" And (varPrev2 = "R" And (varNext2 = "S" Or varNext2 = "L")) Then
                    strLeftPanelCode2 = "E"
                ElseIf varCur2 = "L" And varPrev2 = "S" And (varNext2 = "S" Or (varNext2 = "R" And strPanelType = "L")) Then
                    ' For example, "SLS" gives panel 2 "A" with any primary panel. "SLR" gives "A"
                    ' for a left primary panel and "B" for a right one on the next test.
                    strLeftPanelCode2 = "A"
                ElseIf varCur2 = "L" And varPrev2 = "S" And (varNext2 = "R" And strPanelType = "R") Then
                    strLeftPanelCode2 = "B"
                ElseIf varCur2 = "L" And varPrev2 = "L" And (varNext2 = "S" Or (varNext2 = "R" And strPanelType = "L")) Then
                    strLeftPanelCode2 = "A"
                ElseIf varCur2 = "L" And varPrev2 = "L" And (varNext2 = "R" And strPanelType = "R") Then
                    strLeftPanelCode2 = "B"
                ElseIf varCur2 = "L" And (varPrev2 = "L" Or varPrev2 = "S") And varNext2 = "L" Then
                    ' For example, "LLL" and "SLL" both give the middle panel "D".
                    strLeftPanelCode2 = "D"
                ElseIf varCurChk2 = "L" And varPrev2 = "R" And strUnitMounting = "RL" Then
                    ' This rule also tests the whole hinging string, so it matches only when that
                    ' string is exactly "RL".
                    strLeftPanelCode2 = "C"
                ElseIf varCur2 = "R" And varPrev2 = "S" And (varNext2 = "S" Or varNext2 = "R") Then
                    ' For example, "SRS" and "SRR" give "A". "LRS" depends on the primary panel:
                    ' "A" for a right one and "B" for a left one.
                    strLeftPanelCode2 = "A"
                ElseIf varCur2 = "R" And varPrev2 = "L" And ((varNext2 = "S" Or varNext2 = "R") And strPanelType = "R") Then
                    strLeftPanelCode2 = "A"
                ElseIf varCur2 = "R" And varPrev2 = "L" And ((varNext2 = "S" Or varNext2 = "R") And strPanelType = "L") Then
                    strLeftPanelCode2 = "B"
                ElseIf varCur2 = "R" And varPrev2 = "R" And (varNext2 = "R" Or varNext2 = "S") Then
                    ' For example, "RRS" and "RRR" give "D". An "R" after "R" with "L" or "A" next
                    ' gets no code and is not priced.
                    strLeftPanelCode2 = "D"
                ElseIf varCur2 = "A" And strPanelType = "L" Then
                    ' On panel 2, an "A" letter maps to "A" for a left primary panel and to "B"
                    ' for a right one.
                    strLeftPanelCode2 = "A"
                ElseIf varCur2 = "A" And strPanelType = "R" Then
                    strLeftPanelCode2 = "B"
                End If
            End If

            ' Last-panel rules for a two-panel unit. "S" after "L" is "F" and any other "S" is
            ' "G". "L" after "A" or "R" is "C" and any other "L" is "A". "R" depends on its left
            ' letter and strPanelType.
            If lngPanelWide = 2 Then
                ' For example, "LS" gives panel 2 "F". "SS" and "RS" give "G" on the next test.
                If varCurChk2 = "S" And varPrevChk2 = "L" Then
                    strLeftPanelCode2 = "F"
                ElseIf varCurChk2 = "S" Then
                    strLeftPanelCode2 = "G"
                ElseIf varCurChk2 = "L" And (varPrev2 = "A" Or varPrev2 = "R") Then
                    ' For example, "RL" and "AL" give panel 2 "C". "SL" and "LL" give "A" on the
                    ' next test.
                    strLeftPanelCode2 = "C"
                ElseIf varCurChk2 = "L" Then
                    strLeftPanelCode2 = "A"
                ElseIf varCurChk2 = "R" And (varPrev2 = "S" Or (varPrev2 = "L" And strPanelType = "R")) Then
                    ' For example, "SR" gives "A" with any primary panel. "LR" gives "A" for a
                    ' right primary panel and "B" for a left one on the next test. "RR" gives "D".
                    strLeftPanelCode2 = "A"
                ElseIf varCurChk2 = "R" And (varPrevChk2 = "S" Or (varPrevChk2 = "L" And strPanelType = "L")) Then
                    strLeftPanelCode2 = "B"
                ElseIf varCurChk2 = "R" And varPrevChk2 = "R" Then
                    strLeftPanelCode2 = "D"
                End If
            End If
        End If

        ' Panels 3 to 9 follow the panel 2 pattern, each reading the letters before, at and after
        ' its own position.
        If lngPanelWide >= 3 And (bIsCompleteUnit Or (bIsLooseSash And bSUAll)) Or (bIsLooseSash And bSU3rd) Then
            ' Panel 3 reads positions 2, 3 and 4. For a loose sash with bSU3rd, this can run when
            ' the string is shorter than three letters. The empty current letter then matches no
            ' rule and the panel gets no code.
            varPrev3 = Mid(strUnitMounting, 2, 1)
            varCur3 = Mid(strUnitMounting, 3, 1)
            varNext3 = Mid(strUnitMounting, 4, 1)
            varPrevChk3 = Mid(strUnitMounting, 2, 1)
            varCurChk3 = Mid(strUnitMounting, 3, 1)
            If lngPanelWide <> 3 Then
                If varCur3 = "S" And varPrev3 = "S" And (varNext3 = "S" Or varNext3 = "L") Then
                    strLeftPanelCode3 = "E"
                ElseIf varCur3 = "S" And (varPrev3 = "S" And varNext3 = "R") Then
                    strLeftPanelCode3 = "F"
                ElseIf varCur3 = "S" And (varPrev3 = "L" And varNext3 = "S") Then
                    strLeftPanelCode3 = "F"
                ElseIf varCur3 = "S" And varPrev3 = "R" And (varNext3 = "S" Or varNext3 = "L") Then
                    strLeftPanelCode3 = "E"
                ElseIf varCur3 = "L" And varPrev3 = "S" And (varNext3 = "S" Or (varNext3 = "R" And strPanelType = "L")) Then
                    strLeftPanelCode3 = "A"
                ElseIf varCur3 = "L" And varPrev3 = "S" And (varNext3 = "R" And strPanelType = "R") Then
                    strLeftPanelCode3 = "B"
                ElseIf varCur3 = "L" And varPrev3 = "L" And (varNext3 = "S" Or (varNext3 = "R" And strPanelType = "L")) Then
                    strLeftPanelCode3 = "A"
                ElseIf varCur3 = "L" And varPrev3 = "L" And (varNext3 = "R" And strPanelType = "R") Then
                    strLeftPanelCode3 = "B"
                ElseIf varCur3 = "L" And (varPrev3 = "L" Or varPrev3 = "S") And varNext3 = "L" Then
                    strLeftPanelCode3 = "D"
                ElseIf varCur3 = "R" And varPrev3 = "S" And (varNext3 = "S" Or varNext3 = "R") Then
                    strLeftPanelCode3 = "A"
                ElseIf varCur3 = "R" And varPrev3 = "L" And ((varNext3 = "S" Or varNext3 = "R") And strPanelType = "R") Then
                    strLeftPanelCode3 = "A"
                ElseIf varCur3 = "R" And varPrev3 = "L" And ((varNext3 = "S" Or varNext3 = "R") And strPanelType = "L") Then
                    strLeftPanelCode3 = "B"
                ElseIf varCur3 = "R" And varPrev3 = "R" And (varNext3 = "R" Or varNext3 = "S") Then
                    strLeftPanelCode3 = "D"
                ElseIf varCur3 = "A" And strPanelType = "L" Then
                    ' From panel 3 onward, the "A" mapping is the reverse of panel 2's. An "A"
                    ' with a left primary panel gives "B", and with a right one it gives "A", so
                    ' the same letter can change its price key when it moves one position.
                    strLeftPanelCode3 = "B"
                ElseIf varCur3 = "A" And strPanelType = "R" Then
                    strLeftPanelCode3 = "A"
                End If
            End If

            If lngPanelWide = 3 Then
                ' For example, "SLS" three wide gives panel 3 "F", because its left letter is "L".
                ' "SSS" gives "G", so that unit prices as G, E, G.
                If varCurChk3 = "S" And varPrevChk3 = "L" Then
                    strLeftPanelCode3 = "F"
                ElseIf varCurChk3 = "S" And Not (strUnitMounting = "RSL") Then
                    strLeftPanelCode3 = "G"
                ElseIf varCurChk3 = "L" And varPrev3 = "A" Then
                    ' Unlike the panel 2 last-panel rules, an "L" after "R" does not give "C"
                    ' here. For example, "SRL" gives panel 3 "A" on the next test.
                    strLeftPanelCode3 = "C"
                ElseIf varCurChk3 = "L" Then
                    strLeftPanelCode3 = "A"
                ElseIf varCurChk3 = "R" And (varPrev3 = "S" Or (varPrev3 = "L" And strPanelType = "R")) Then
                    strLeftPanelCode3 = "A"
                ElseIf varCurChk3 = "R" And (varPrevChk3 = "S" Or (varPrevChk3 = "L" And strPanelType = "L")) Then
                    strLeftPanelCode3 = "B"
                ElseIf varCurChk3 = "R" And varPrevChk3 = "R" Then
                    strLeftPanelCode3 = "D"
                End If
            End If
        End If

        If lngPanelWide >= 4 And (bIsCompleteUnit Or (bIsLooseSash And bSUAll)) Or (bIsLooseSash And bSU4th) Then
            ' Panel 4 reads positions 3, 4 and 5. Its middle rules match panel 3's rules one for
            ' one, including the reversed "A" mapping.
            varPrev4 = Mid(strUnitMounting, 3, 1)
            varCur4 = Mid(strUnitMounting, 4, 1)
            varNext4 = Mid(strUnitMounting, 5, 1)
            varPrevChk4 = Mid(strUnitMounting, 3, 1)
            varCurChk4 = Mid(strUnitMounting, 4, 1)
            If lngPanelWide <> 4 Then
                If varCur4 = "S" And varPrev4 = "S" And (varNext4 = "S" Or varNext4 = "L") Then
                    strLeftPanelCode4 = "E"
                ElseIf varCur4 = "S" And (varPrev4 = "S" And varNext4 = "R") Then
                    strLeftPanelCode4 = "F"
                ElseIf varCur4 = "S" And (varPrev4 = "L" And varNext4 = "S") Then
                    strLeftPanelCode4 = "F"
                ElseIf varCur4 = "S" And varPrev4 = "R" And (varNext4 = "S" Or varNext4 = "L") Then
                    strLeftPanelCode4 = "E"
                ElseIf varCur4 = "L" And varPrev4 = "S" And (varNext4 = "S" Or (varNext4 = "R" And strPanelType = "L")) Then
                    strLeftPanelCode4 = "A"
                ElseIf varCur4 = "L" And varPrev4 = "S" And (varNext4 = "R" And strPanelType = "R") Then
                    strLeftPanelCode4 = "B"
                ElseIf varCur4 = "L" And varPrev4 = "L" And (varNext4 = "S" Or (varNext4 = "R" And strPanelType = "L")) Then
                    strLeftPanelCode4 = "A"
                ElseIf varCur4 = "L" And varPrev4 = "L" And (varNext4 = "R" And strPanelType = "R") Then
                    strLeftPanelCode4 = "B"
                ElseIf varCur4 = "L" And (varPrev4 = "L" Or varPrev4 = "S") And varNext4 = "L" Then
                    strLeftPanelCode4 = "D"
                ElseIf varCur4 = "R" And varPrev4 = "S" And (varNext4 = "S" Or varNext4 = "R") Then
                    strLeftPanelCode4 = "A"
                ElseIf varCur4 = "R" And varPrev4 = "L" And ((varNext4 = "S" Or varNext4 = "R") And strPanelType = "R") Then
                    strLeftPanelCode4 = "A"
                ElseIf varCur4 = "R" And varPrev4 = "L" And ((varNext4 = "S" Or varNext4 = "R") And strPanelType = "L") Then
                    strLeftPanelCode4 = "B"
                ElseIf varCur4 = "R" And varPrev4 = "R" And (varNext4 = "R" Or varNext4 = "S") Then
                    strLeftPanelCode4 = "D"
                ElseIf varCur4 = "A" And strPanelType = "L" Then
                    strLeftPanelCode4 = "B"
                ElseIf varCur4 = "A" And strPanelType = "R" Then
                    strLeftPanelCode4 = "A"
                End If
            End If

            If lngPanelWide = 4 Then
                ' For example, "SSLS" four wide gives panel 4 "F", because the letter before it is
                ' "L". "SSSS" gives "G" on the next test.
                If varCurChk4 = "S" And varPrevChk4 = "L" Then
                    strLeftPanelCode4 = "F"
                ElseIf Not (strUnitMounting = "RAAL") And varCur4 = "S" Then
                    strLeftPanelCode4 = "G"
                ElseIf varCurChk4 = "L" And varPrevChk4 = "A" Then
                    ' For example, "RAAL" gives panel 4 "C" here, since the letter before the
                    ' final "L" is "A". "SSSL" gives "A" on the next test.
                    strLeftPanelCode4 = "C"
                ElseIf varCurChk4 = "L" Then
                    strLeftPanelCode4 = "A"
                ElseIf varCurChk4 = "R" And (varPrev4 = "S" Or (varPrev4 = "L" And strPanelType = "R")) Then
                    strLeftPanelCode4 = "A"
                ElseIf varCurChk4 = "R" And (varPrevChk4 = "S" Or (varPrevChk4 = "L" And strPanelType = "L")) Then
                    strLeftPanelCode4 = "B"
                ElseIf varCurChk4 = "R" And varPrevChk4 = "R" Then
                    strLeftPanelCode4 = "D"
                ElseIf strUnitMounting = "RAAL" Then
                    strLeftPanelCode4 = "C"
                End If
            End If
        End If

        If lngPanelWide >= 5 And (bIsCompleteUnit Or (bIsLooseSash And bSUAll)) Or (bIsLooseSash And bSU5th) Then
            ' Panel 5 reads positions 4, 5 and 6. Its middle and last-panel rules follow panel
            ' 4's, without the tests on the whole string "RAAL".
            varPrev5 = Mid(strUnitMounting, 4, 1)
            varCur5 = Mid(strUnitMounting, 5, 1)
            varNext5 = Mid(strUnitMounting, 6, 1)
            varPrevChk5 = Mid(strUnitMounting, 4, 1)
            varCurChk5 = Mid(strUnitMounting, 5, 1)
            If lngPanelWide <> 5 Then
                If varCur5 = "S" And varPrev5 = "S" And (varNext5 = "S" Or varNext5 = "L") Then
                    strLeftPanelCode5 = "E"
                ElseIf varCur5 = "S" And (varPrev5 = "S" And varNext5 = "R") Then
                    strLeftPanelCode5 = "F"
                ElseIf varCur5 = "S" And (varPrev5 = "L" And varNext5 = "S") Then
                    strLeftPanelCode5 = "F"
                ElseIf varCur5 = "S" And varPrev5 = "R" And (varNext5 = "S" Or varNext5 = "L") Then
                    strLeftPanelCode5 = "E"
                ElseIf varCur5 = "L" And varPrev5 = "S" And (varNext5 = "S" Or (varNext5 = "R" And strPanelType = "L")) Then
                    strLeftPanelCode5 = "A"
                ElseIf varCur5 = "L" And varPrev5 = "S" And (varNext5 = "R" And strPanelType = "R") Then
                    strLeftPanelCode5 = "B"
                ElseIf varCur5 = "L" And varPrev5 = "L" And (varNext5 = "S" Or (varNext5 = "R" And strPanelType = "L")) Then
                    strLeftPanelCode5 = "A"
                ElseIf varCur5 = "L" And varPrev5 = "L" And (varNext5 = "R" And strPanelType = "R") Then
                    strLeftPanelCode5 = "B"
                ElseIf varCur5 = "L" And (varPrev5 = "L" Or varPrev5 = "S") And varNext5 = "L" Then
                    strLeftPanelCode5 = "D"
                ElseIf varCur5 = "R" And varPrev5 = "S" And (varNext5 = "S" Or varNext5 = "R") Then
                    strLeftPanelCode5 = "A"
                ElseIf varCur5 = "R" And varPrev5 = "L" And ((varNext5 = "S" Or varNext5 = "R") And strPanelType = "R") Then
                    strLeftPanelCode5 = "A"
                ElseIf varCur5 = "R" And varPrev5 = "L" And ((varNext5 = "S" Or varNext5 = "R") And strPanelType = "L") Then
                    strLeftPanelCode5 = "B"
                ElseIf varCur5 = "R" And varPrev5 = "R" And (varNext5 = "R" Or varNext5 = "S") Then
                    strLeftPanelCode5 = "D"
                ElseIf varCur5 = "A" And strPanelType = "L" Then
                    strLeftPanelCode5 = "B"
                ElseIf varCur5 = "A" And strPanelType = "R" Then
                    strLeftPanelCode5 = "A"
                End If
            End If

            ' For example, "SSSSL" five wide gives panel 5 "A", and "SSSAL" gives "C", because
            ' only the letter just before the last one counts.
            If lngPanelWide = 5 Then
                If varCurChk5 = "S" And varPrevChk5 = "L" Then
                    strLeftPanelCode5 = "F"
                ElseIf varCurChk5 = "S" Then
                    strLeftPanelCode5 = "G"
                ElseIf varCurChk5 = "L" And varPrev5 = "A" Then
                    strLeftPanelCode5 = "C"
                ElseIf varCurChk5 = "L" Then
                    strLeftPanelCode5 = "A"
                ElseIf varCurChk5 = "R" And (varPrev5 = "S" Or (varPrev5 = "L" And strPanelType = "R")) Then
                    strLeftPanelCode5 = "A"
                ElseIf varCurChk5 = "R" And (varPrevChk5 = "S" Or (varPrevChk5 = "L" And strPanelType = "L")) Then
                    strLeftPanelCode5 = "B"
                ElseIf varCurChk5 = "R" And varPrevChk5 = "R" Then
                    strLeftPanelCode5 = "D"
                End If
            End If
        End If


        If lngPanelWide >= 6 And (bIsCompleteUnit Or (bIsLooseSash And bSUAll)) Or (bIsLooseSash And bSU6th) Then
            ' Panel 6 reads positions 5, 6 and 7. On the complete-unit path it runs only when the
            ' panel count is at least 6. A unit with six sub-units but a count of 5 leaves panel 6
            ' with a size class and no code, so it is not priced.
            varPrev6 = Mid(strUnitMounting, 5, 1)
            varCur6 = Mid(strUnitMounting, 6, 1)
            varNext6 = Mid(strUnitMounting, 7, 1)
            varPrevChk6 = Mid(strUnitMounting, 5, 1)
            varCurChk6 = Mid(strUnitMounting, 6, 1)
            If lngPanelWide <> 6 Then
                If varCur6 = "S" And varPrev6 = "S" And (varNext6 = "S" Or varNext6 = "L") Then
                    strLeftPanelCode6 = "E"
                ElseIf varCur6 = "S" And (varPrev6 = "S" And varNext6 = "R") Then
                    strLeftPanelCode6 = "F"
                ElseIf varCur6 = "S" And (varPrev6 = "L" And varNext6 = "S") Then
                    strLeftPanelCode6 = "F"
                ElseIf varCur6 = "S" And varPrev6 = "R" And (varNext6 = "S" Or varNext6 = "L") Then
                    strLeftPanelCode6 = "E"
                ElseIf varCur6 = "L" And varPrev6 = "S" And (varNext6 = "S" Or (varNext6 = "R" And strPanelType = "L")) Then
                    strLeftPanelCode6 = "A"
                ElseIf varCur6 = "L" And varPrev6 = "S" And (varNext6 = "R" And strPanelType = "R") Then
                    strLeftPanelCode6 = "B"
                ElseIf varCur6 = "L" And varPrev6 = "L" And (varNext6 = "S" Or (varNext6 = "R" And strPanelType = "L")) Then
                    strLeftPanelCode6 = "A"
                ElseIf varCur6 = "L" And varPrev6 = "L" And (varNext6 = "R" And strPanelType = "R") Then
                    strLeftPanelCode6 = "B"
                ElseIf varCur6 = "L" And (varPrev6 = "L" Or varPrev6 = "S") And varNext6 = "L" Then
                    strLeftPanelCode6 = "D"
                ElseIf varCur6 = "R" And varPrev6 = "S" And (varNext6 = "S" Or varNext6 = "R") Then
                    strLeftPanelCode6 = "A"
                ElseIf varCur6 = "R" And varPrev6 = "L" And ((varNext6 = "S" Or varNext6 = "R") And strPanelType = "R") Then
                    strLeftPanelCode6 = "A"
                ElseIf varCur6 = "R" And varPrev6 = "L" And ((varNext6 = "S" Or varNext6 = "R") And strPanelType = "L") Then
                    strLeftPanelCode6 = "B"
                ElseIf varCur6 = "R" And varPrev6 = "R" And (varNext6 = "R" Or varNext6 = "S") Then
                    strLeftPanelCode6 = "D"
                ElseIf varCur6 = "A" And strPanelType = "L" Then
                    strLeftPanelCode6 = "B"
                ElseIf varCur6 = "A" And strPanelType = "R" Then
                    strLeftPanelCode6 = "A"
                End If
            End If

            ' For example, "SSSSSR" six wide gives panel 6 "A" on the first "R" test, since the
            ' letter before it is "S", whatever the primary panel.
            If lngPanelWide = 6 Then
                If varCurChk6 = "S" And varPrevChk6 = "L" Then
                    strLeftPanelCode6 = "F"
                ElseIf varCurChk6 = "S" Then
                    strLeftPanelCode6 = "G"
                ElseIf varCurChk6 = "L" And varPrev6 = "A" Then
                    strLeftPanelCode6 = "C"
                ElseIf varCurChk6 = "L" Then
                    strLeftPanelCode6 = "A"
                ElseIf varCurChk6 = "R" And (varPrev6 = "S" Or (varPrev6 = "L" And strPanelType = "R")) Then
                    strLeftPanelCode6 = "A"
                ElseIf varCurChk6 = "R" And (varPrevChk6 = "S" Or (varPrevChk6 = "L" And strPanelType = "L")) Then
                    strLeftPanelCode6 = "B"
                ElseIf varCurChk6 = "R" And varPrevChk6 = "R" Then
                    strLeftPanelCode6 = "D"
                End If
            End If
        End If

        If lngPanelWide >= 7 And (bIsCompleteUnit Or (bIsLooseSash And bSUAll)) Or (bIsLooseSash And bSU7th) Then
            ' Panel 7 reads positions 6, 7 and 8, following the same middle and last-panel rules
            ' as panel 6.
            varPrev7 = Mid(strUnitMounting, 6, 1)
            varCur7 = Mid(strUnitMounting, 7, 1)
            varNext7 = Mid(strUnitMounting, 8, 1)
            varPrevChk7 = Mid(strUnitMounting, 6, 1)
            varCurChk7 = Mid(strUnitMounting, 7, 1)
            If lngPanelWide <> 7 Then
                If varCur7 = "S" And varPrev7 = "S" And (varNext7 = "S" Or varNext7 = "L") Then
                    strLeftPanelCode7 = "E"
                ElseIf varCur7 = "S" And (varPrev7 = "S" And varNext7 = "R") Then
                    strLeftPanelCode7 = "F"
                ElseIf varCur7 = "S" And (varPrev7 = "L" And varNext7 = "S") Then
                    strLeftPanelCode7 = "F"
                ElseIf varCur7 = "S" And varPrev7 = "R" And (varNext7 = "S" Or varNext7 = "L") Then
                    strLeftPanelCode7 = "E"
                ElseIf varCur7 = "L" And varPrev7 = "S" And (varNext7 = "S" Or (varNext7 = "R" And strPanelType = "L")) Then
                    strLeftPanelCode7 = "A"
                ElseIf varCur7 = "L" And varPrev7 = "S" And (varNext7 = "R" And strPanelType = "R") Then
                    strLeftPanelCode7 = "B"
                ElseIf varCur7 = "L" And varPrev7 = "L" And (varNext7 = "S" Or (varNext7 = "R" And strPanelType = "L")) Then
                    strLeftPanelCode7 = "A"
                ElseIf varCur7 = "L" And varPrev7 = "L" And (varNext7 = "R" And strPanelType = "R") Then
                    strLeftPanelCode7 = "B"
                ElseIf varCur7 = "L" And (varPrev7 = "L" Or varPrev7 = "S") And varNext7 = "L" Then
                    strLeftPanelCode7 = "D"
                ElseIf varCur7 = "R" And varPrev7 = "S" And (varNext7 = "S" Or varNext7 = "R") Then
                    ' For example, in "SSSSSSRSS" panel 7 is an "R" between two "S" letters and
                    ' gets "A".
                    strLeftPanelCode7 = "A"
                ElseIf varCur7 = "R" And varPrev7 = "L" And ((varNext7 = "S" Or varNext7 = "R") And strPanelType = "R") Then
                    strLeftPanelCode7 = "A"
                ElseIf varCur7 = "R" And varPrev7 = "L" And ((varNext7 = "S" Or varNext7 = "R") And strPanelType = "L") Then
                    strLeftPanelCode7 = "B"
                ElseIf varCur7 = "R" And varPrev7 = "R" And (varNext7 = "R" Or varNext7 = "S") Then
                    strLeftPanelCode7 = "D"
                ElseIf varCur7 = "A" And strPanelType = "L" Then
                    strLeftPanelCode7 = "B"
                ElseIf varCur7 = "A" And strPanelType = "R" Then
                    strLeftPanelCode7 = "A"
                End If
            End If

            ' For example, "SSSSSRR" seven wide gives panel 7 "D". "SSSSSLR" gives "A" for a right
            ' primary panel and "B" for a left one.
            If lngPanelWide = 7 Then
                If varCurChk7 = "S" And varPrevChk7 = "L" Then
                    strLeftPanelCode7 = "F"
                ElseIf varCurChk7 = "S" Then
                    strLeftPanelCode7 = "G"
                ElseIf varCurChk7 = "L" And varPrev7 = "A" Then
                    strLeftPanelCode7 = "C"
                ElseIf varCurChk7 = "L" Then
                    strLeftPanelCode7 = "A"
                ElseIf varCurChk7 = "R" And (varPrev7 = "S" Or (varPrev7 = "L" And strPanelType = "R")) Then
                    strLeftPanelCode7 = "A"
                ElseIf varCurChk7 = "R" And (varPrevChk7 = "S" Or (varPrevChk7 = "L" And strPanelType = "L")) Then
                    strLeftPanelCode7 = "B"
                ElseIf varCurChk7 = "R" And varPrevChk7 = "R" Then
                    strLeftPanelCode7 = "D"
                End If
            End If
        End If

        If lngPanelWide >= 8 And (bIsCompleteUnit Or (bIsLooseSash And bSUAll)) Or (bIsLooseSash And bSU8th) Then
            ' Panel 8 reads positions 7, 8 and 9, with the same rule sets as the panels before it.
            varPrev8 = Mid(strUnitMounting, 7, 1)
            varCur8 = Mid(strUnitMounting, 8, 1)
            varNext8 = Mid(strUnitMounting, 9, 1)
            varPrevChk8 = Mid(strUnitMounting, 7, 1)
            varCurChk8 = Mid(strUnitMounting, 8, 1)
            If lngPanelWide <> 8 Then
                If varCur8 = "S" And varPrev8 = "S" And (varNext8 = "S" Or varNext8 = "L") Then
                    strLeftPanelCode8 = "E"
                ElseIf varCur8 = "S" And (varPrev8 = "S" And varNext8 = "R") Then
                    strLeftPanelCode8 = "F"
                ElseIf varCur8 = "S" And (varPrev8 = "L" And varNext8 = "S") Then
                    strLeftPanelCode8 = "F"
                ElseIf varCur8 = "S" And varPrev8 = "R" And (varNext8 = "S" Or varNext8 = "L") Then
                    strLeftPanelCode8 = "E"
                ElseIf varCur8 = "L" And varPrev8 = "S" And (varNext8 = "S" Or (varNext8 = "R" And strPanelType = "L")) Then
                    strLeftPanelCode8 = "A"
                ElseIf varCur8 = "L" And varPrev8 = "S" And (varNext8 = "R" And strPanelType = "R") Then
                    strLeftPanelCode8 = "B"
                ElseIf varCur8 = "L" And varPrev8 = "L" And (varNext8 = "S" Or (varNext8 = "R" And strPanelType = "L")) Then
                    strLeftPanelCode8 = "A"
                ElseIf varCur8 = "L" And varPrev8 = "L" And (varNext8 = "R" And strPanelType = "R") Then
                    strLeftPanelCode8 = "B"
                ElseIf varCur8 = "L" And (varPrev8 = "L" Or varPrev8 = "S") And varNext8 = "L" Then
                    strLeftPanelCode8 = "D"
                ElseIf varCur8 = "R" And varPrev8 = "S" And (varNext8 = "S" Or varNext8 = "R") Then
                    strLeftPanelCode8 = "A"
                ElseIf varCur8 = "R" And varPrev8 = "L" And ((varNext8 = "S" Or varNext8 = "R") And strPanelType = "R") Then
                    strLeftPanelCode8 = "A"
                ElseIf varCur8 = "R" And varPrev8 = "L" And ((varNext8 = "S" Or varNext8 = "R") And strPanelType = "L") Then
                    strLeftPanelCode8 = "B"
                ElseIf varCur8 = "R" And varPrev8 = "R" And (varNext8 = "R" Or varNext8 = "S") Then
                    strLeftPanelCode8 = "D"
                ElseIf varCur8 = "A" And strPanelType = "L" Then
                    strLeftPanelCode8 = "B"
                ElseIf varCur8 = "A" And strPanelType = "R" Then
                    strLeftPanelCode8 = "A"
                End If
            End If

            ' For example, "SSSSSSSS" eight wide gives panel 8 "G". Panels 2 to 7 of that string
            ' get "E" and panel 1 gets "G".
            If lngPanelWide = 8 Then
                If varCurChk8 = "S" And varPrevChk8 = "L" Then
                    strLeftPanelCode8 = "F"
                ElseIf varCurChk8 = "S" Then
                    strLeftPanelCode8 = "G"
                ElseIf varCurChk8 = "L" And varPrev8 = "A" Then
                    strLeftPanelCode8 = "C"
                ElseIf varCurChk8 = "L" Then
                    strLeftPanelCode8 = "A"
                ElseIf varCurChk8 = "R" And (varPrev8 = "S" Or (varPrev8 = "L" And strPanelType = "R")) Then
                    strLeftPanelCode8 = "A"
                ElseIf varCurChk8 = "R" And (varPrevChk8 = "S" Or (varPrevChk8 = "L" And strPanelType = "L")) Then
                    strLeftPanelCode8 = "B"
                ElseIf varCurChk8 = "R" And varPrevChk8 = "R" Then
                    strLeftPanelCode8 = "D"
                End If
            End If
        End If

        If lngPanelWide >= 9 And (bIsCompleteUnit Or (bIsLooseSash And bSUAll)) Or (bIsLooseSash And bSU9th) Then
            ' Panel 9 reads positions 8, 9 and 10. Its next letter is the tenth one, the last
            ' position this method reads for any panel.
            varPrev9 = Mid(strUnitMounting, 8, 1)
            varCur9 = Mid(strUnitMounting, 9, 1)
            varNext9 = Mid(strUnitMounting, 10, 1)
            varPrevChk9 = Mid(strUnitMounting, 8, 1)
            varCurChk9 = Mid(strUnitMounting, 9, 1)
            If lngPanelWide <> 9 Then
                If varCur9 = "S" And varPrev9 = "S" And (varNext9 = "S" Or varNext9 = "L") Then
                    strLeftPanelCode9 = "E"
                ElseIf varCur9 = "S" And (varPrev9 = "S" And varNext9 = "R") Then
                    strLeftPanelCode9 = "F"
                ElseIf varCur9 = "S" And (varPrev9 = "L" And varNext9 = "S") Then
                    strLeftPanelCode9 = "F"
                ElseIf varCur9 = "S" And varPrev9 = "R" And (varNext9 = "S" Or varNext9 = "L") Then
                    strLeftPanelCode9 = "E"
                ElseIf varCur9 = "L" And varPrev9 = "S" And (varNext9 = "S" Or (varNext9 = "R" And strPanelType = "L")) Then
                    strLeftPanelCode9 = "A"
                ElseIf varCur9 = "L" And varPrev9 = "S" And (varNext9 = "R" And strPanelType = "R") Then
                    strLeftPanelCode9 = "B"
                ElseIf varCur9 = "L" And varPrev9 = "L" And (varNext9 = "S" Or (varNext9 = "R" And strPanelType = "L")) Then
                    strLeftPanelCode9 = "A"
                ElseIf varCur9 = "L" And varPrev9 = "L" And (varNext9 = "R" And strPanelType = "R") Then
                    strLeftPanelCode9 = "B"
                ElseIf varCur9 = "L" And (varPrev9 = "L" Or varPrev9 = "S") And varNext9 = "L" Then
                    strLeftPanelCode9 = "D"
                ElseIf varCur9 = "R" And varPrev9 = "S" And (varNext9 = "S" Or varNext9 = "R") Then
                    strLeftPanelCode9 = "A"
                ElseIf varCur9 = "R" And varPrev9 = "L" And ((varNext9 = "S" Or varNext9 = "R") And strPanelType = "R") Then
                    strLeftPanelCode9 = "A"
                ElseIf varCur9 = "R" And varPrev9 = "L" And ((varNext9 = "S" Or varNext9 = "R") And strPanelType = "L") Then
                    strLeftPanelCode9 = "B"
                ElseIf varCur9 = "R" And varPrev9 = "R" And (varNext9 = "R" Or varNext9 = "S") Then
                    strLeftPanelCode9 = "D"
                ElseIf varCur9 = "A" And strPanelType = "L" Then
                    strLeftPanelCode9 = "B"
                ElseIf varCur9 = "A" And strPanelType = "R" Then
                    strLeftPanelCode9 = "A"
                End If
            End If

            ' For example, "LLLLLLLLL" nine wide gives panel 9 "A", while panel 1 and panels 2 to
            ' 8 all get "D".
            If lngPanelWide = 9 Then
                If varCurChk9 = "S" And varPrevChk9 = "L" Then
                    strLeftPanelCode9 = "F"
                ElseIf varCurChk9 = "S" Then
                    strLeftPanelCode9 = "G"
                ElseIf varCurChk9 = "L" And varPrev9 = "A" Then
                    strLeftPanelCode9 = "C"
                ElseIf varCurChk9 = "L" Then
                    strLeftPanelCode9 = "A"
                ElseIf varCurChk9 = "R" And (varPrev9 = "S" Or (varPrev9 = "L" And strPanelType = "R")) Then
                    strLeftPanelCode9 = "A"
                ElseIf varCurChk9 = "R" And (varPrevChk9 = "S" Or (varPrevChk9 = "L" And strPanelType = "L")) Then
                    strLeftPanelCode9 = "B"
                ElseIf varCurChk9 = "R" And varPrevChk9 = "R" Then
                    strLeftPanelCode9 = "D"
                End If
            End If
        End If

        ' Panel 10 is always treated as the last panel. There is no eleventh letter to read, and
        ' characters past the tenth are never looked at.
        If lngPanelWide >= 10 And (bIsCompleteUnit Or (bIsLooseSash And bSUAll)) Or (bIsLooseSash And bSU10th) Then
            ' Panel 10 has no middle-panel set. For a loose sash with bSU10th and a panel count
            ' below 10, it is still coded with these last-panel rules.
            varPrev10 = Mid(strUnitMounting, 9, 1)
            varCur10 = Mid(strUnitMounting, 10, 1)
            If varCur10 = "S" And varPrev10 = "L" Then
                strLeftPanelCode10 = "F"
            ElseIf varCur10 = "S" Then
                strLeftPanelCode10 = "G"
            ElseIf varCur10 = "L" And varPrev10 = "A" Then
                strLeftPanelCode10 = "C"
            ElseIf varCur10 = "L" Then
                strLeftPanelCode10 = "A"
            ElseIf varCur10 = "R" And (varPrev10 = "S" Or (varPrev10 = "L" And strPanelType = "R")) Then
                strLeftPanelCode10 = "A"
            ElseIf varCur10 = "R" And (varPrev10 = "S" Or (varPrev10 = "L" And strPanelType = "L")) Then
                ' The rule above already takes an "R" after "S". This one can therefore only match
                ' an "R" after "L" with a left primary panel.
                strLeftPanelCode10 = "B"
            ElseIf varCur10 = "R" And varPrev10 = "R" Then
                strLeftPanelCode10 = "D"
            End If
        End If

        'Check for LS hardware & accessories (2nd Level items)
        sngLSHardwarePrice = 0
        sngLSHardwareActPrice = 0
        sngLSHardwareFxdPrice = 0
        sngLSHardwareStatPrice = 0
        ' Handles are priced per side. On each side with a non-zero amount, one panel gets the
        ' "sLeadHandle" price and the rest get "sActiveHandle". Every stat panel gets
        ' "sFixedHandle". Example: left 3, right 2 and stat 1 price 2 lead, 3 active and 1 fixed
        ' handle. These lookups do not use size class or position code.
        If strHandleType = "180 Inset Handle" Then
            ' A zero or negative left amount skips the left side. Both handle pieces then stay at
            ' 0 until the right side adds to them.
            If varLeftAmt > 0 Then
                ' All three handle lookups share the second key "428" and use "-" for the third
                ' and fourth keys. Only the first key and the price book change the looked-up
                ' value.
                sngLSHardwareActPrice = DataAccess.LookupPricingAttr("sLeadHandle", "428", "-", "-", iPriceBook)
                ' Subtracting one leaves out the panel already priced as the lead handle, so an
                ' amount of 1 adds 0 here.
                sngLSHardwareFxdPrice = (varLeftAmt - 1) * DataAccess.LookupPricingAttr("sActiveHandle", "428", "-", "-", iPriceBook)
            End If
            If varRightAmt > 0 Then
                ' This adds to the left-side figures rather than replacing them, so a unit with
                ' handles on both sides pays for two lead handles.
                sngLSHardwareActPrice = sngLSHardwareActPrice + DataAccess.LookupPricingAttr("sLeadHandle", "428", "-", "-", iPriceBook)
                sngLSHardwareFxdPrice = sngLSHardwareFxdPrice + ((varRightAmt - 1) * DataAccess.LookupPricingAttr("sActiveHandle", "428", "-", "-", iPriceBook))
            End If
            If varStatAmt > 0 Then
                ' Suppose the lookups return 20 for lead, 5 for active and 8 for fixed. Left 3,
                ' right 2 and stat 1 then give 40 for lead handles, (3-1)*5 + (2-1)*5 = 15 for
                ' active ones and 8 for stat, so sngLSHardwarePrice is 63.
                sngLSHardwareStatPrice = varStatAmt * DataAccess.LookupPricingAttr("sFixedHandle", "428", "-", "-", iPriceBook)
            End If

            ' This handle total is added only to the unit hardware total below. The channel and
            ' wheel totals never include it.
            sngLSHardwarePrice = sngLSHardwareActPrice + sngLSHardwareFxdPrice + sngLSHardwareStatPrice
        End If

        ' Complete units, and loose sashes with every panel selected, are priced with the second
        ' key "1". The loose-sash branches with particular panels use "535" for channel and "536"
        ' for wheels with the same codes and classes.
        If bIsCompleteUnit Or (bIsLooseSash And bSUAll) Then
            ' Both the position code and the size class must be set. A panel with either one empty
            ' keeps an sngPrice of 0.
            If strLeftPanelCode1 <> "" And strSash1 <> "" Then
                ' The key order is position code, "1", size class, the Yes/No flag and price book.
                ' For example, panel 1 coded "G" with class "2" for a user without the 2011
                ' setting looks up ("G", "1", "2", "No").
                sngPrice1 = oWindow.LookupPricingAttr(strLeftPanelCode1, "1", strSash1, strCustomerAppSetting, iPriceBook)
            End If

            If strLeftPanelCode2 <> "" And strSash2 <> "" Then
                sngPrice2 = oWindow.LookupPricingAttr(strLeftPanelCode2, "1", strSash2, strCustomerAppSetting, iPriceBook)
            End If

            If strLeftPanelCode3 <> "" And strSash3 <> "" Then
                sngPrice3 = oWindow.LookupPricingAttr(strLeftPanelCode3, "1", strSash3, strCustomerAppSetting, iPriceBook)
            End If

            If strLeftPanelCode4 <> "" And strSash4 <> "" Then
                sngPrice4 = oWindow.LookupPricingAttr(strLeftPanelCode4, "1", strSash4, strCustomerAppSetting, iPriceBook)
            End If

            If strLeftPanelCode5 <> "" And strSash5 <> "" Then
                sngPrice5 = oWindow.LookupPricingAttr(strLeftPanelCode5, "1", strSash5, strCustomerAppSetting, iPriceBook)
            End If

            If strLeftPanelCode6 <> "" And strSash6 <> "" Then
                sngPrice6 = oWindow.LookupPricingAttr(strLeftPanelCode6, "1", strSash6, strCustomerAppSetting, iPriceBook)
            End If

            If strLeftPanelCode7 <> "" And strSash7 <> "" Then
                sngPrice7 = oWindow.LookupPricingAttr(strLeftPanelCode7, "1", strSash7, strCustomerAppSetting, iPriceBook)
            End If

            If strLeftPanelCode8 <> "" And strSash8 <> "" Then
                sngPrice8 = oWindow.LookupPricingAttr(strLeftPanelCode8, "1", strSash8, strCustomerAppSetting, iPriceBook)
            End If

            If strLeftPanelCode9 <> "" And strSash9 <> "" Then
                sngPrice9 = oWindow.LookupPricingAttr(strLeftPanelCode9, "1", strSash9, strCustomerAppSetting, iPriceBook)
            End If

            If strLeftPanelCode10 <> "" And strSash10 <> "" Then
                sngPrice10 = oWindow.LookupPricingAttr(strLeftPanelCode10, "1", strSash10, strCustomerAppSetting, iPriceBook)
            End If

            ' This is a single-precision sum of up to ten panel prices plus the handle total.
            sngTotalLSHardwarePrice = sngPrice1 + sngPrice2 + sngPrice3 + sngPrice4 + sngPrice5 + sngPrice6 + sngPrice7 + sngPrice8 + sngPrice9 + sngPrice10 + sngLSHardwarePrice
        End If

        ' Loose sashes with only some panels selected get separate channel and wheel totals. The
        ' unit hardware total then stays 0 unless the branch above also ran.
        If bIsLooseSash And Not bSUAll Then
            ' The channel lookups differ from the unit ones only in the second key, "535". The
            ' codes, classes and Yes/No flag are the same values computed above.
            If strLeftPanelCode1 <> "" And strSash1 <> "" Then
                sngPrice1 = oWindow.LookupPricingAttr(strLeftPanelCode1, "535", strSash1, strCustomerAppSetting, iPriceBook)
            End If

            If strLeftPanelCode2 <> "" And strSash2 <> "" Then
                sngPrice2 = oWindow.LookupPricingAttr(strLeftPanelCode2, "535", strSash2, strCustomerAppSetting, iPriceBook)
            End If

            If strLeftPanelCode3 <> "" And strSash3 <> "" Then
                sngPrice3 = oWindow.LookupPricingAttr(strLeftPanelCode3, "535", strSash3, strCustomerAppSetting, iPriceBook)
            End If

            If strLeftPanelCode4 <> "" And strSash4 <> "" Then
                sngPrice4 = oWindow.LookupPricingAttr(strLeftPanelCode4, "535", strSash4, strCustomerAppSetting, iPriceBook)
            End If

            If strLeftPanelCode5 <> "" And strSash5 <> "" Then
                sngPrice5 = oWindow.LookupPricingAttr(strLeftPanelCode5, "535", strSash5, strCustomerAppSetting, iPriceBook)
            End If

            If strLeftPanelCode6 <> "" And strSash6 <> "" Then
                sngPrice6 = oWindow.LookupPricingAttr(strLeftPanelCode6, "535", strSash6, strCustomerAppSetting, iPriceBook)
            End If

            If strLeftPanelCode7 <> "" And strSash7 <> "" Then
                sngPrice7 = oWindow.LookupPricingAttr(strLeftPanelCode7, "535", strSash7, strCustomerAppSetting, iPriceBook)
            End If

            If strLeftPanelCode8 <> "" And strSash8 <> "" Then
                sngPrice8 = oWindow.LookupPricingAttr(strLeftPanelCode8, "535", strSash8, strCustomerAppSetting, iPriceBook)
            End If

            If strLeftPanelCode9 <> "" And strSash9 <> "" Then
                sngPrice9 = oWindow.LookupPricingAttr(strLeftPanelCode9, "535", strSash9, strCustomerAppSetting, iPriceBook)
            End If

            If strLeftPanelCode10 <> "" And strSash10 <> "" Then
                sngPrice10 = oWindow.LookupPricingAttr(strLeftPanelCode10, "535", strSash10, strCustomerAppSetting, iPriceBook)
            End If

            sngTotalLSHardwareChannelPrice = sngPrice1 + sngPrice2 + sngPrice3 + sngPrice4 + sngPrice5 + sngPrice6 + sngPrice7 + sngPrice8 + sngPrice9 + sngPrice10
        End If

        ' This block reuses sngPrice1 to sngPrice10. All three pricing blocks use the same guards,
        ' so each slot is either overwritten here or was never set, and no channel or unit price
        ' leaks into the wheel total. Keep the guards identical across the three blocks.
        If bIsLooseSash And Not bSUAll Then
            If strLeftPanelCode1 <> "" And strSash1 <> "" Then
                ' The wheel lookups use the second key "536". For example, a loose sash with only
                ' bSU2nd set and hinging "SS" two wide codes panel 2 "G". Channel and wheel then
                ' look up "G" with "535" and "536" and the same size class.
                sngPrice1 = oWindow.LookupPricingAttr(strLeftPanelCode1, "536", strSash1, strCustomerAppSetting, iPriceBook)
            End If

            If strLeftPanelCode2 <> "" And strSash2 <> "" Then
                sngPrice2 = oWindow.LookupPricingAttr(strLeftPanelCode2, "536", strSash2, strCustomerAppSetting, iPriceBook)
            End If

            If strLeftPanelCode3 <> "" And strSash3 <> "" Then
                sngPrice3 = oWindow.LookupPricingAttr(strLeftPanelCode3, "536", strSash3, strCustomerAppSetting, iPriceBook)
            End If

            If strLeftPanelCode4 <> "" And strSash4 <> "" Then
                sngPrice4 = oWindow.LookupPricingAttr(strLeftPanelCode4, "536", strSash4, strCustomerAppSetting, iPriceBook)
            End If

            If strLeftPanelCode5 <> "" And strSash5 <> "" Then
                sngPrice5 = oWindow.LookupPricingAttr(strLeftPanelCode5, "536", strSash5, strCustomerAppSetting, iPriceBook)
            End If

            If strLeftPanelCode6 <> "" And strSash6 <> "" Then
                sngPrice6 = oWindow.LookupPricingAttr(strLeftPanelCode6, "536", strSash6, strCustomerAppSetting, iPriceBook)
            End If

            If strLeftPanelCode7 <> "" And strSash7 <> "" Then
                sngPrice7 = oWindow.LookupPricingAttr(strLeftPanelCode7, "536", strSash7, strCustomerAppSetting, iPriceBook)
            End If

            If strLeftPanelCode8 <> "" And strSash8 <> "" Then
                sngPrice8 = oWindow.LookupPricingAttr(strLeftPanelCode8, "536", strSash8, strCustomerAppSetting, iPriceBook)
            End If

            If strLeftPanelCode9 <> "" And strSash9 <> "" Then
                sngPrice9 = oWindow.LookupPricingAttr(strLeftPanelCode9, "536", strSash9, strCustomerAppSetting, iPriceBook)
            End If

            If strLeftPanelCode10 <> "" And strSash10 <> "" Then
                sngPrice10 = oWindow.LookupPricingAttr(strLeftPanelCode10, "536", strSash10, strCustomerAppSetting, iPriceBook)
            End If

            ' Like the channel total, the wheel total counts only panels that have both a position
            ' code and a size class, and it holds no handle price.
            sngTotalLSWheelPrice = sngPrice1 + sngPrice2 + sngPrice3 + sngPrice4 + sngPrice5 + sngPrice6 + sngPrice7 + sngPrice8 + sngPrice9 + sngPrice10
        End If

        ' Each total starts at 0, so a total whose branch did not run returns 0. Any strReturn not
        ' listed here matches no Case and also returns 0.
        Select Case strReturn
            ' strReturn must equal one of these three strings to get a non-zero result.
            Case "Unit Hardware Price"
                ' This total holds the panel prices from the second-key "1" lookups plus the
                ' handle price when the handle type matched.
                Return sngTotalLSHardwarePrice
            Case "Panel Hardware Channel Price"
                Return sngTotalLSHardwareChannelPrice
            Case "Panel Wheels Price"
                Return sngTotalLSWheelPrice
        End Select


    End Function

End Class
