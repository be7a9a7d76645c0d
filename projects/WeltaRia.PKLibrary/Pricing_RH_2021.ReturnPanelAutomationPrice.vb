' Prices the add-ons of a configured window: panel automation accessories, Marvel optional
' hardware, the impact upcharge on frames and sashes, and impact glass for one glass sub-unit.
' Each function reads answers with GetQuestionCurrentBackEndValue and resolves the price book ID
' from the window's LibraryObject. Rates come from oCommon.LookupPricingAttr, keyed by a code
' string and up to three key columns, or from Pricing_GetComponentListPriceByCost for component
' numbers. A quantity answer counts only when IsNumeric accepts it, and is then converted by
' Frac2Num; otherwise it is zero. The functions share no state, so they can be called in any
' order.
Imports WeltaRia
Imports WeltaRia.PKLibrary.SharedLibrary.MathHelpers
Imports TormeVex.GeneralMath

Partial Public Class Pricing_RH_2021
    Inherits WeltaRia.VSAPKLibrary

#Region "Component Processing"

    ''' <summary>
    ''' Returns 0 unless the Panel Automation answer differs from "No". Otherwise it adds the motor
    ''' type price, each kit's unit price times its count, and the extended warranty price, then
    ''' rounds the total to the cent. oCommon is passed ByRef but is only used for lookups.
    ''' </summary>
    Private Function ReturnPanelAutomationPrice(ByRef oCommon As VSACommon, oWindow As Window) As Single
        'this will return a total price from all of the options that can be selected in the window
        Dim pb_id As Integer
        Dim lprice As Single
        Dim touchscreencount, interiorwallcount, exteriorwallcount, wirelessinteriorcount, wirelessexteriorcount, wirelessremotecount As Integer
        Dim overheadcount, eyeballcount, invertedcount, gearboxcount, phoneappcount, thinlinecount As Integer
        Dim touchscreenamount, interiorwallamount, exteriorwallamount, mothertype, overheadmothion, eyeball, invertedmotor, gearbox, phoneapp As String
        Dim wirelessinteriorwall, wirelessexteriorwall, wirelessremotes, thinline As String

        pb_id = GetPriceBookID(oWindow.LibraryObject)
        lprice = 0
        ' Only an answer of exactly "No" skips pricing; any other text, in any casing or wording,
        ' enters the block.
        If GetQuestionCurrentBackEndValue(oWindow, "Hardware-Accessories", "Panel Automation", True, "") <> "No" Then
            '-----------------------Electric----------------------------
            mothertype = GetQuestionCurrentBackEndValue(oWindow, "Hardware-Accessories", "Panel Automation-Motor Type", True, "")
            ' The motor type answer text is itself the lookup key, so a pricing row must carry the
            ' same text as the answer or that part prices at whatever the lookup yields for an
            ' unknown key.
            lprice += oCommon.LookupPricingAttr(mothertype, "644", "-", "-", pb_id)
            touchscreenamount = GetQuestionCurrentBackEndValue(oWindow, "Hardware-Accessories", "Touch Screens Kits", True, "")
            touchscreencount = 0
            ' A blank or non-numeric answer leaves the count at 0, so that kit adds nothing.
            ' Frac2Num's result is stored in an Integer and is converted on assignment.
            If IsNumeric(touchscreenamount) Then
                touchscreencount = Frac2Num(touchscreenamount)
            End If
            lprice += oCommon.LookupPricingAttr("Touch Screen Kit", "644", "-", "-", pb_id) * touchscreencount

            interiorwallamount = GetQuestionCurrentBackEndValue(oWindow, "Hardware-Accessories", "Interior Wall Switch Kits", True, "")
            interiorwallcount = 0
            If IsNumeric(interiorwallamount) Then
                interiorwallcount = Frac2Num(interiorwallamount)
                ' The first interior wall switch kit is not charged: an answer of "3" bills 2
                ' kits, "1" bills none, and 0 stays 0.
                If interiorwallcount >= 1 Then
                    interiorwallcount -= 1
                End If
            End If
            lprice += oCommon.LookupPricingAttr("Interior Wall Switch Kit", "644", "-", "-", pb_id) * interiorwallcount

            exteriorwallamount = GetQuestionCurrentBackEndValue(oWindow, "Hardware-Accessories", "Exterior Wall Switch Kits", True, "")
            exteriorwallcount = 0
            If IsNumeric(exteriorwallamount) Then
                exteriorwallcount = Frac2Num(exteriorwallamount)
            End If
            lprice += oCommon.LookupPricingAttr("Exterior Wall Switch Kit", "644", "-", "-", pb_id) * exteriorwallcount

            wirelessinteriorwall = GetQuestionCurrentBackEndValue(oWindow, "Hardware-Accessories", "Wireless Interior Wall Switch Kits", True, "")
            wirelessinteriorcount = 0
            If IsNumeric(wirelessinteriorwall) Then
                wirelessinteriorcount = Frac2Num(wirelessinteriorwall)
            End If
            lprice += oCommon.LookupPricingAttr("Wireless Interior Wall Switch Kit", "644", "-", "-", pb_id) * wirelessinteriorcount

            wirelessexteriorwall = GetQuestionCurrentBackEndValue(oWindow, "Hardware-Accessories", "Wireless Exterior Wall Switch Kits", True, "")
            wirelessexteriorcount = 0
            If IsNumeric(wirelessexteriorwall) Then
                wirelessexteriorcount = Frac2Num(wirelessexteriorwall)
            End If
            lprice += oCommon.LookupPricingAttr("Wireless Exterior Wall Switch Kit", "644", "-", "-", pb_id) * wirelessexteriorcount

            wirelessremotes = GetQuestionCurrentBackEndValue(oWindow, "Hardware-Accessories", "Wireless Remote Kits", True, "")
            wirelessremotecount = 0
            If IsNumeric(wirelessremotes) Then
                wirelessremotecount = Frac2Num(wirelessremotes)
            End If
            lprice += oCommon.LookupPricingAttr("Wireless Remote Kit", "644", "-", "-", pb_id) * wirelessremotecount

            overheadmothion = GetQuestionCurrentBackEndValue(oWindow, "Hardware-Accessories", "Overhead Motion Sensor Kits", True, "")
            overheadcount = 0
            If IsNumeric(overheadmothion) Then
                overheadcount = Frac2Num(overheadmothion)
                ' As with interior wall switches, one overhead motion sensor kit is free: "2"
                ' bills 1.
                If overheadcount >= 1 Then
                    overheadcount -= 1
                End If
            End If

            ' The key string is used exactly as written and must match the pricing row's text
            ' character for character.
            lprice += oCommon.LookupPricingAttr("Overhead Moter Sensor Kit", "644", "-", "-", pb_id) * overheadcount

            eyeball = GetQuestionCurrentBackEndValue(oWindow, "Hardware-Accessories", "Eye Ball Sensor Kits", True, "")
            eyeballcount = 0
            If IsNumeric(eyeball) Then
                eyeballcount = Frac2Num(eyeball)
            End If
            lprice += oCommon.LookupPricingAttr("Eye Ball Sensor Kit", "644", "-", "-", pb_id) * eyeballcount

            invertedmotor = GetQuestionCurrentBackEndValue(oWindow, "Hardware-Accessories", "Panel Automation-Inverted Motor Kits", True, "")
            invertedcount = 0
            If IsNumeric(invertedmotor) Then
                invertedcount = Frac2Num(invertedmotor)
            End If
            lprice += oCommon.LookupPricingAttr("Inverted Motor Kit", "644", "-", "-", pb_id) * invertedcount

            gearbox = GetQuestionCurrentBackEndValue(oWindow, "Hardware-Accessories", "Panel Automation-90 Degree Gear Box Kits", True, "")
            gearboxcount = 0
            If IsNumeric(gearbox) Then
                gearboxcount = Frac2Num(gearbox)
            End If
            lprice += oCommon.LookupPricingAttr("90 Degree Gear Box Kit", "644", "-", "-", pb_id) * gearboxcount

            phoneapp = GetQuestionCurrentBackEndValue(oWindow, "Hardware-Accessories", "Phone/Tablet App", True, "")
            phoneappcount = 0
            If IsNumeric(phoneapp) Then
                phoneappcount = Frac2Num(phoneapp)
            End If
            lprice += oCommon.LookupPricingAttr("Phone App", "644", "-", "-", pb_id) * phoneappcount

            thinline = GetQuestionCurrentBackEndValue(oWindow, "Hardware-Accessories", "ThinLine Exterior KeyPad", True, "")
            thinlinecount = 0
            If IsNumeric(thinline) Then
                thinlinecount = Frac2Num(thinline)
            End If
            lprice += oCommon.LookupPricingAttr("ThinLine Exterior KeyPad", "644", "-", "-", pb_id) * thinlinecount

            Dim extwarranty As String = GetQuestionCurrentBackEndValue(oWindow, "Hardware-Accessories", "Panel Automation Extended Warranty", True, "")
            ' Like the motor type, the warranty answer text is the lookup key.
            lprice += oCommon.LookupPricingAttr(extwarranty, "644", "-", "-", pb_id)
            ' Rounding happens only inside the block; when automation is off, the function returns
            ' the untouched 0.
            lprice = Round(lprice, 0.01, RoundDirection.RoundNearest)


        End If
        Return lprice
    End Function

    ''' <summary>
    ''' Prices four Marvel accessories by component number, each at its answered quantity, through
    ''' Pricing_GetComponentListPriceByCost with the price book and window. No gating question is
    ''' checked: each item prices on its own quantity. The sum is rounded to the cent and returned
    ''' by assigning the function name.
    ''' </summary>
    Private Function ReturnMarvelOptionalHardwareAddOn(ByRef oCommon As VSACommon, oWindow As Window) As Single
        Dim sensorcount, receivercount, remotecount, switchcount As Integer
        Dim iPriceBookID As Integer = GetPriceBookID(oWindow.LibraryObject)
        Dim dPrice As Single = 0
        Dim comp As String

        comp = GetQuestionCurrentBackEndValue(oWindow, "Hardware-Accessories", "Marvel Wall Switches", True, "")
        switchcount = 0

        If IsNumeric(comp) Then
            switchcount = Frac2Num(comp)
        End If
        ' A zero, blank or non-numeric quantity skips the component call entirely, so nothing is
        ' looked up for items that were not chosen.
        If switchcount > 0 Then
            dPrice += Pricing_GetComponentListPriceByCost("5147990", switchcount, iPriceBookID, oWindow)
        End If


        comp = GetQuestionCurrentBackEndValue(oWindow, "Hardware-Accessories", "Marvel RF Receivers", True, "")
        receivercount = 0
        If IsNumeric(comp) Then
            receivercount = Frac2Num(comp)
        End If
        If receivercount > 0 Then
            dPrice += Pricing_GetComponentListPriceByCost("5150400", receivercount, iPriceBookID, oWindow)
        End If

        comp = GetQuestionCurrentBackEndValue(oWindow, "Hardware-Accessories", "Marvel Handheld Remotes", True, "")
        remotecount = 0
        If IsNumeric(comp) Then
            remotecount = Frac2Num(comp)
        End If
        If remotecount > 0 Then
            dPrice += Pricing_GetComponentListPriceByCost("5150600", remotecount, iPriceBookID, oWindow)
        End If

        comp = GetQuestionCurrentBackEndValue(oWindow, "Hardware-Accessories", "Marvel Rain Sensors", True, "")
        sensorcount = 0
        If IsNumeric(comp) Then
            sensorcount = Frac2Num(comp)
        End If
        If sensorcount > 0 Then
            dPrice += Pricing_GetComponentListPriceByCost("5150660", sensorcount, iPriceBookID, oWindow)
        End If

        dPrice = Round(dPrice, 0.01, RoundDirection.RoundNearest)
        ReturnMarvelOptionalHardwareAddOn = dPrice
    End Function


    ''' <summary>
    ''' Computes the impact upcharge for a frame or sash. Only units with an included frame or sash
    ''' sub-unit that are not folding doors or windows are priced. One branch is picked by product
    ''' type, and the first match wins. Every other case returns 0.
    ''' </summary>
    Private Function ImpactPrice(oCommon As VSACommon, oWindow As Window) As Single
        Dim pb_id As Integer
        Dim catlist = 0
        Dim portion = 0
        pb_id = GetPriceBookID(oWindow.LibraryObject)
        Dim dPrice As Single = 0

        Dim bIsLS, bIsEX, bIsDH, bIsSH, bIsDSHS, bIsDSHT, bIsSDT, bIsSliding, bIsSTSD As Boolean
        Dim bIsCas, bIsDH2, bIsCB, bIsBC, bIsDHB, bIsSHB, bIsAll, bIsGeo, bIsRad, bIsCasement, bIsAwning As Boolean
        Dim bIsFC, bIsIFC, bIsICS, bIsIT, bIsCAPic, bIsTT, bIsTTP, bIsTTT, bIsVL, bLooseFrame As Boolean
        Dim bIsLooseSash, bIsSU As Boolean
        If (CC_IsSubUnitIncludedFrame(oWindow) Or CC_IsSubUnitIncludedSash(oWindow)) And (Not CC_IsFoldingDoorOrWindow(oWindow)) Then
            bIsLS = CC_IsLiftandSlide(oWindow)
            bIsEX = CC_IsExteriorDoor(oWindow)
            bIsDH = CC_IsDoubleHung(oWindow)
            bIsSH = CC_IsSingleHung(oWindow)
            bIsDSHS = CC_IsDoubleSingleHungStudio(oWindow)
            bIsDSHT = CC_IsDoubleSingleHungTransom(oWindow)
            bIsSDT = CC_IsSwingingDoorTransom(oWindow)
            bIsSliding = CC_IsSlidingDoor(oWindow)
            bIsSTSD = CC_IsSlidingDoorTransom(oWindow)
            bIsCas = CC_IsCasementProduct(oWindow)
            bIsDH2 = CC_IsDoubleHungProduct(oWindow)
            bIsCB = CC_IsCasementBay(oWindow)
            bIsBC = CC_IsCasementBow(oWindow)
            bIsDHB = CC_IsDoubleHungBay(oWindow)
            bIsSHB = CC_IsSingleHungBay(oWindow)
            bIsAll = CC_IsAllStat(oWindow)
            bIsGeo = CC_IsGeometric(oWindow)
            bIsRad = CC_IsRadiusHead(oWindow)
            bIsCasement = CC_IsCasement(oWindow)
            bIsAwning = CC_IsAwning(oWindow)
            bIsFC = CC_IsFrenchCasement(oWindow)
            bIsIFC = CC_IsInswingFrenchCasement(oWindow)
            bIsICS = CC_IsInswingCasement(oWindow)
            bIsCAPic = CC_IsCasementAwningPicture(oWindow)
            bIsIT = CC_IsCasementAwningTransom(oWindow)
            bIsTT = CC_IsTiltTurn(oWindow)
            bIsTTP = CC_IsTiltTurnPicture(oWindow)
            bIsTTT = CC_IsTiltTurnTransom(oWindow)
            bIsVL = CC_IsVistaLuxe(oWindow)
            bLooseFrame = CC_IsLooseFrame(oWindow)
            bIsLooseSash = CC_IsLooseSash(oWindow)
            bIsSU = CC_IsSUAll(oWindow)

            ' Series is matched by exact name; of the three flags, only bIsUltra steers a branch
            ' below.
            Dim bIsHeritage As Boolean = (oWindow.SeriesName = "Heritage Series")
            Dim bIsClassic As Boolean = (oWindow.SeriesName = "Classic Series")
            Dim bIsUltra As Boolean = (oWindow.SeriesName = "Ultra Series")


            Dim hinging As String
            Dim model As String
            Dim framemat As String
            Dim glass As String
            Dim paneltype As String
            Dim operation As String
            Dim panelthickness As String
            Dim bflag As String
            Dim performance As String


            performance = GetQuestionCurrentBackEndValue(oWindow, "Performance", "Performance", True, "")
            hinging = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Hinging", True, "")
            model = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Model", True, "")
            framemat = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Frame Type", True, "")
            glass = GetQuestionCurrentBackEndValue(oWindow, "Glass", "Glass", True, "")
            paneltype = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Panel Style", True, "")
            operation = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Operation", True, "")
            panelthickness = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Panel Thickness", True, "")
            bflag = ""
            ' bflag is the row key for every lookup in this function: "SGL" when the glass answer
            ' contains "Single", otherwise "HK", including a blank answer.
            If glass.Contains("Single") Then
                bflag = "SGL"
            Else
                bflag = "HK"
            End If
            Dim panelsWide As Single
            ' panelsWide stays 0 when there is no parent windowset or no "Number of Panels Wide"
            ' question; per-panel products below then come out as 0.
            If Not oWindow.ParentWindowset Is Nothing Then
                If Not oWindow.ParentWindowset.LayoutQuestions.Item("Number of Panels Wide") Is Nothing Then
                    panelsWide = oWindow.ParentWindowset.LayoutQuestions.Item("Number of Panels Wide").CurrentFloatValue
                End If
            End If

            ' And binds tighter than Or, so this reads: not a loose frame, and either model
            ' "Garden-Aire" (sliding or not) or a sliding unit that is the wood model or
            ' VistaLuxe. The lookup is keyed by the panel count itself.
            If (model = "Garden-Aire" Or (model = "Complementary Forgent - Wood" Or bIsVL) And bIsSliding) And Not bLooseFrame Then ' Fixed price, Garden-Aire or WCC models
                dPrice = oCommon.LookupPricingAttr(panelsWide, "233", bflag, "-", pb_id)
                ' For GardenAire, the price given is per SU, not per frame
                If bIsLooseSash And Not bIsSU Then dPrice /= panelsWide

            ElseIf bIsLS And Not bLooseFrame Then
                ' Lift-and-slide uses a per-panel rate times panelsWide; the loose-sash line below
                ' divides it back to a single panel's rate.
                dPrice = oCommon.LookupPricingAttr("Yes", "244", "-", "-", pb_id) * panelsWide
                If bIsLooseSash And Not bIsSU Then dPrice /= panelsWide
            ElseIf bIsEX And Not bLooseFrame Then
                ' Order matters: the Zone 3 missile case for 2 1/4" outswing doors must be tested
                ' before the general 2 1/4" outswing case, or it would never be reached. Its key
                ' appends "-IPD3" to bflag, e.g. "HK-IPD3".
                If Not bIsAll And panelthickness = "2 1/4""" And operation = "Outswing" And performance.Contains("Missile D - Zone 3") Then
                    dPrice = oCommon.LookupPricingAttr(bflag & "-IPD3", "470", "-", "-", pb_id)
                ElseIf Not bIsAll And panelthickness = "2 1/4""" And operation = "Outswing" Then
                    dPrice = oCommon.LookupPricingAttr(bflag, "470", "-", "-", pb_id)
                ElseIf Not bIsAll Then
                    ' Other non-all-stat doors are keyed by panel count, with operation and bflag
                    ' as extra keys; all-stat doors use a per-panel rate times panelsWide.
                    dPrice = oCommon.LookupPricingAttr(panelsWide, "234", operation, bflag, pb_id)
                Else
                    dPrice = oCommon.LookupPricingAttr(bflag, "235", "-", "-", pb_id) * panelsWide
                End If
                If bIsLooseSash And Not bIsSU Then dPrice /= panelsWide
            ElseIf (bIsDH Or bIsSH Or bIsDSHS Or bIsDHB Or bIsSHB) And Not bLooseFrame Then
                ' Magnum models skip the first four tests and are priced by "241". For studio
                ' units, the "238" and "239" conditions are exact complements on the Zone 4 or
                ' Hurricane Zone with HK test, so exactly one applies to a non-Magnum studio. If
                ' no inner test holds, dPrice stays 0.
                If (bIsDH Or bIsSH) And performance.Contains("Impact Missile D - Zone 3") And Not model.Contains("Magnum") Then
                    dPrice = oCommon.LookupPricingAttr(bflag, "236", "-", "-", pb_id)
                ElseIf (bIsDH Or bIsSH) And (performance.Contains("Impact Missile D - Zone 4") Or performance.Contains("Hurricane Zone")) And Not model.Contains("Magnum") Then
                    dPrice = oCommon.LookupPricingAttr(bflag, "237", "-", "-", pb_id)
                ElseIf bIsDSHS And Not ((performance.Contains("Impact Missile D - Zone 4") Or performance.Contains("Hurricane Zone")) And bflag = "HK") And Not model.Contains("Magnum") Then
                    dPrice = oCommon.LookupPricingAttr(bflag, "238", "-", "-", pb_id)
                ElseIf bIsDSHS And ((performance.Contains("Impact Missile D - Zone 4") Or performance.Contains("Hurricane Zone")) And bflag = "HK") And Not model.Contains("Magnum") Then
                    dPrice = oCommon.LookupPricingAttr(bflag, "239", "-", "-", pb_id)
                ElseIf model.Contains("Magnum") Then
                    dPrice = oCommon.LookupPricingAttr(bflag, "241", "-", "-", pb_id)
                End If
                ' Only plain double or single hung loose sashes are halved; the other unit types
                ' in this branch keep the full price.
                If (bIsDH Or bIsSH) And bIsLooseSash And Not bIsSU Then dPrice /= 2
            ElseIf (bIsDSHT Or bIsSDT Or bIsSTSD) And (Not bLooseFrame Or (bLooseFrame And framemat.Contains("Direct Set"))) Then
                dPrice = oCommon.LookupPricingAttr(bflag, "240", "-", "-", pb_id)
            ElseIf (bIsCas Or bIsTT Or bIsTTP Or bIsTTT) And (Not bLooseFrame Or (bLooseFrame And framemat.Contains("Direct Set"))) Then
                ' stype selects the key column for the casement and tilt-turn tables. The first
                ' matching test wins, so a unit flagged both tilt-turn and tilt-turn transom gets
                ' "CS". If no flag matches, stype stays empty.
                Dim stype As String = ""
                If bIsCasement Or bIsCB Or bIsBC Or bIsTT Or bIsFC Or bIsICS Or bIsIFC Then
                    stype = "CS"
                ElseIf bIsAwning Then
                    stype = "AW"
                ElseIf bIsIT Or bIsTTT Then
                    stype = "CST"
                ElseIf bIsCAPic Or bIsTTP Then
                    stype = "PW"
                End If
                ' For L, R or V hinging: non-Ultra, non-push-out units use "242"; push-out models
                ' use "248" in any series. Non-Ultra units with other hinging use "243". Ultra
                ' units fall through to the frame-material tests.
                If (hinging = "L" Or hinging = "R" Or hinging = "V") And Not bIsUltra And Not model.Contains("Push Out") Then
                    dPrice = oCommon.LookupPricingAttr(bflag, "242", stype, "-", pb_id)
                ElseIf (hinging = "L" Or hinging = "R" Or hinging = "V") And model.Contains("Push Out") Then
                    dPrice = oCommon.LookupPricingAttr(bflag, "248", "-", "-", pb_id)
                ElseIf Not bIsUltra Then
                    dPrice = oCommon.LookupPricingAttr(bflag, "243", stype, "-", pb_id)
                ElseIf bIsUltra And Not (framemat.Contains("OGEE") Or framemat.Contains("Beveled")) Then
                    ' The Ultra row takes an extra key of "V" for vertical hinging and "-" for
                    ' every other hinging.
                    Dim sPBH As String = "-"
                    If hinging = "V" Then
                        sPBH = "V"
                    End If
                    dPrice = oCommon.LookupPricingAttr(bflag, "245", stype, sPBH, pb_id)
                ElseIf bIsUltra And (framemat.Contains("OGEE") Or framemat.Contains("Beveled")) Then
                    dPrice = oCommon.LookupPricingAttr(bflag, "249", "-", "-", pb_id)
                End If
            End If

        End If

        ' dPrice is still 0 when the gate failed or no branch matched.
        Return dPrice

    End Function

    ''' <summary>
    ''' Prices impact glass for a single glass sub-unit. Unit-level answers, the price book, and the
    ''' loose-glass and Vivante checks come from the topmost window, while tint and glass type come
    ''' from the sub-unit itself. The price is area times a rate, then scaled by tint, shape and
    ''' size factors.
    ''' </summary>
    Private Function ImpactGlassPrice(ByVal oCommon As VSACommon, ByVal oGlassSU As WeltaRia.Window) As Single
        Dim pb_id As Integer
        Dim portion As Single = 0
        Dim bIsLooseGlass As Boolean

        Dim oRoot As WeltaRia.Window = oGlassSU
        ' Walks ParentWindow links up to the root so unit-level questions and the price book are
        ' read there, however deep the glass sub-unit sits.
        Do While Not oRoot.ParentWindow Is Nothing
            oRoot = oRoot.ParentWindow
        Loop
        pb_id = GetPriceBookID(oRoot.LibraryObject)
        Dim dprice As Single = 0

        ' bIsIncluded is an Object; it starts with the inclusion check's result, and the If below
        ' converts it to Boolean at run time.
        Dim bIsIncluded As Object = CC_IsSubUnitIncludedGlass(oGlassSU)
        Dim glassSSU, laminated, glasstype, performance As String
        glassSSU = GetQuestionCurrentBackEndValue(oRoot, "Glass", "Glass", True, "")
        laminated = GetQuestionCurrentBackEndValue(oGlassSU, "Glass", "Laminate Color / Glass Tint", True, "")
        glasstype = GetQuestionCurrentBackEndValue(oGlassSU, "Glass", "Glass Type", True, "")
        performance = GetQuestionCurrentBackEndValue(oRoot, "Performance", "Performance", True, "")
        bIsLooseGlass = CC_IsLooseGlass(oRoot)

        Dim bIsVivante As Boolean = CC_IsVivante(oRoot)

        ' Vivante units return 0 before any other rule is checked.
        If bIsVivante Then Return 0
        If glassSSU.Contains("No Glass") Then bIsIncluded = False

        ' Standard performance excludes the glass unless the glass type starts with "Lami". Loose
        ' glass is always excluded, as is a unit whose glass answer contains "No Glass".
        If performance = "Standard Performance" And Not glasstype.StartsWith("Lami") Then bIsIncluded = False
        If bIsLooseGlass Then bIsIncluded = False

        If bIsIncluded Then
            Dim bIsGeo As Boolean
            Dim bIsRad As Boolean
            Dim width, height As Single
            width = oGlassSU.Width
            height = oGlassSU.Height
            If bIsLooseGlass Then
                width = Round(width, 2, RoundDirection.RoundNearest)
                height = Round(height, 2, RoundDirection.RoundNearest)
            End If
            bIsGeo = CC_IsGeometric(oGlassSU)
            bIsRad = CC_IsRadiusHead(oGlassSU)

            Dim bflag As String
            bflag = ""
            If glassSSU.Contains("Single") Then
                bflag = "SGL"
            Else
                bflag = "HK"
            End If
            ' Area is width times height over 144, rounded to 0.01, with a floor of 3. For
            ' example, 24 x 30 gives 720/144 = 5.00, and 12 x 20 gives 1.67, which is raised to 3.
            portion = Round((width * height / 144), 0.01, RoundDirection.RoundNearest)
            If portion < 3 Then portion = 3
            ' Base price is area times the bflag rate, rounded to 0.05. Each multiplier below is
            ' applied in turn to the running price and rounded again, so the order of steps
            ' changes the cents.
            dprice = Round(portion * oCommon.LookupPricingAttr(bflag, "230", "-", "-", pb_id), 0.05, RoundDirection.RoundNearest)
            ' Any laminate answer other than blank or "Clear" applies the tint factor.
            If Not laminated = "" And Not laminated = "Clear" Then
                dprice = Round(dprice * oCommon.LookupPricingAttr("Tint", "578", "-", "-", pb_id), 0.05, RoundDirection.RoundNearest)
            End If
            ' A geometric unit takes the "232" factor; the radius-head factor applies only when
            ' the unit is not geometric.
            If bIsGeo Then
                dprice = Round(dprice * oCommon.LookupPricingAttr("Yes", "232", "-", "-", pb_id), 0.05, RoundDirection.RoundNearest)
            ElseIf bIsRad Then
                dprice = Round(dprice * oCommon.LookupPricingAttr("Yes", "231", "-", "-", pb_id), 0.05, RoundDirection.RoundNearest)
            End If
            ' Tinted glass strictly larger than 60 in both dimensions gets a further factor;
            ' exactly 60 does not qualify.
            If Not laminated = "" And Not laminated = "Clear" And width > 60 And height > 60 Then
                dprice = Round(dprice * oCommon.LookupPricingAttr("Tint Over 60 x 60", "578", "-", "-", pb_id), 0.05, RoundDirection.RoundNearest)
            End If
            ' These two scalings are not rounded. A 61 x 100 unit has an area of 42.36, which is
            ' over 40, and both sides exceed 60, so its price is multiplied by 2 and then by 1.3.
            If portion > 40 Then dprice *= 2
            If width > 60 And height > 60 Then dprice *= 1.3
        End If

        ' Excluded glass returns 0.
        Return dprice

    End Function


#End Region

End Class
