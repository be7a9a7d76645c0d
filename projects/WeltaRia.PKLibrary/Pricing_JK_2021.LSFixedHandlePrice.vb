' Computes three hardware surcharges for a window or door unit: fixed sash handles, door strike
' colour and beveled panel edges. Each function climbs from the given window to its topmost parent
' and gets the price book ID from the window's library object. It then reads answers from the
' "Hardware-Accessories" or "Unit" questions and prices them through LookupPricingAttr under an
' attribute code ("428", "416" or "0"). The functions share no state and need no call order, and
' each returns 0 when no charge applies.
Option Strict Off
Option Explicit On

Partial Public Class Pricing_JK_2021
    Inherits VSAPKLibrary


    Private Function LSFixedHandlePrice(ByVal oCommon As VSACommon, ByVal oWindow As Window) As Single
        Dim DoorStrikeColor, DoorHandleType, NewStyle, SubCategory, FixedHandle1stSash, FixedHandle2ndSash, FixedHandle3rdSash, FixedHandle4thSash, FixedHandle5thSash, FixedHandle6thSash, FixedHandle7thSash, FixedHandle8thSash, FixedHandle9thSash, FixedHandle10thSash As String
        Dim PriceBookID As Integer
        Dim Price As Single
        Dim FixedPrice As Single
        Dim FixedQty As Single
        Dim PriceStyle As Single = 0

        Dim ParentWin As String
        Dim Win As Window
        Win = oWindow

        ' The two Nots cancel, so this climbs parents until ParentWindow is Nothing; Win is the
        ' topmost window and is used only for the old-pricing check, while every hardware answer
        ' is read from oWindow itself.
        Do Until Not Not (Win.ParentWindow Is Nothing)
            Win = Win.ParentWindow
        Loop


        Dim CC_OldPricing As Boolean
        Dim CC_OldPriceUser As String = "No"
        Dim UnitPrice As Single = 0
        Dim UnitQty As String = "No"

        PriceBookID = GetPriceBookID(oWindow.LibraryObject)


        DoorStrikeColor = GetQuestionCurrentBackEndValue(oWindow, "Hardware-Accessories", "Hardware Color", True)
        DoorHandleType = GetQuestionCurrentBackEndValue(oWindow, "Hardware-Accessories", "Door Handle Type", True)

        ' The Boolean is turned into "Yes"/"No" because LookupPricingAttr takes it as a string
        ' key.
        CC_OldPricing = CC_Old2011PricingUser(Win)

        CC_OldPriceUser = "No"
        If CC_OldPricing = True Then
            CC_OldPriceUser = "Yes"
        End If

        FixedHandle1stSash = GetQuestionCurrentBackEndValue(oWindow, "Hardware-Accessories", "Hardware for 1st Sash", False)
        FixedHandle2ndSash = GetQuestionCurrentBackEndValue(oWindow, "Hardware-Accessories", "Hardware for 2nd Sash", False)
        FixedHandle3rdSash = GetQuestionCurrentBackEndValue(oWindow, "Hardware-Accessories", "Hardware for 3rd Sash", False)
        FixedHandle4thSash = GetQuestionCurrentBackEndValue(oWindow, "Hardware-Accessories", "Hardware for 4th Sash", False)
        FixedHandle5thSash = GetQuestionCurrentBackEndValue(oWindow, "Hardware-Accessories", "Hardware for 5th Sash", False)
        FixedHandle6thSash = GetQuestionCurrentBackEndValue(oWindow, "Hardware-Accessories", "Hardware for 6th Sash", False)
        FixedHandle7thSash = GetQuestionCurrentBackEndValue(oWindow, "Hardware-Accessories", "Hardware for 7th Sash", False)
        FixedHandle8thSash = GetQuestionCurrentBackEndValue(oWindow, "Hardware-Accessories", "Hardware for 8th Sash", False)
        FixedHandle9thSash = GetQuestionCurrentBackEndValue(oWindow, "Hardware-Accessories", "Hardware for 9th Sash", False)
        FixedHandle10thSash = GetQuestionCurrentBackEndValue(oWindow, "Hardware-Accessories", "Hardware for 10th Sash", False)


        ' A sash counts when its answer is any of the four fixed-handle choices; FixedQty starts
        ' at 0, so answers of "Fixed Handle" on sash 1 and "Fixed Handle Only" on sash 3, with no
        ' other match, give FixedQty = 2.
        If FixedHandle1stSash = "Fixed Handle Only" Or FixedHandle1stSash = "Fixed Handle with Cylinder" Or FixedHandle1stSash = "Fixed Double Handle with Cylinder" Or FixedHandle1stSash = "Fixed Handle" Then
            FixedQty = FixedQty + 1
        End If

        If FixedHandle2ndSash = "Fixed Handle Only" Or FixedHandle2ndSash = "Fixed Handle with Cylinder" Or FixedHandle2ndSash = "Fixed Double Handle with Cylinder" Or FixedHandle2ndSash = "Fixed Handle" Then
            FixedQty = FixedQty + 1
        End If

        If FixedHandle3rdSash = "Fixed Handle Only" Or FixedHandle3rdSash = "Fixed Handle with Cylinder" Or FixedHandle3rdSash = "Fixed Double Handle with Cylinder" Or FixedHandle3rdSash = "Fixed Handle" Then
            FixedQty = FixedQty + 1
        End If

        If FixedHandle4thSash = "Fixed Handle Only" Or FixedHandle4thSash = "Fixed Handle with Cylinder" Or FixedHandle4thSash = "Fixed Double Handle with Cylinder" Or FixedHandle4thSash = "Fixed Handle" Then
            FixedQty = FixedQty + 1
        End If

        If FixedHandle5thSash = "Fixed Handle Only" Or FixedHandle5thSash = "Fixed Handle with Cylinder" Or FixedHandle5thSash = "Fixed Double Handle with Cylinder" Or FixedHandle5thSash = "Fixed Handle" Then
            FixedQty = FixedQty + 1
        End If

        If FixedHandle6thSash = "Fixed Handle Only" Or FixedHandle6thSash = "Fixed Handle with Cylinder" Or FixedHandle6thSash = "Fixed Double Handle with Cylinder" Or FixedHandle6thSash = "Fixed Handle" Then
            FixedQty = FixedQty + 1
        End If

        If FixedHandle7thSash = "Fixed Handle Only" Or FixedHandle7thSash = "Fixed Handle with Cylinder" Or FixedHandle7thSash = "Fixed Double Handle with Cylinder" Or FixedHandle7thSash = "Fixed Handle" Then
            FixedQty = FixedQty + 1
        End If

        If FixedHandle8thSash = "Fixed Handle Only" Or FixedHandle8thSash = "Fixed Handle with Cylinder" Or FixedHandle8thSash = "Fixed Double Handle with Cylinder" Or FixedHandle8thSash = "Fixed Handle" Then
            FixedQty = FixedQty + 1
        End If

        If FixedHandle9thSash = "Fixed Handle Only" Or FixedHandle9thSash = "Fixed Handle with Cylinder" Or FixedHandle9thSash = "Fixed Double Handle with Cylinder" Or FixedHandle9thSash = "Fixed Handle" Then
            FixedQty = FixedQty + 1
        End If

        If FixedHandle10thSash = "Fixed Handle Only" Or FixedHandle10thSash = "Fixed Handle with Cylinder" Or FixedHandle10thSash = "Fixed Double Handle with Cylinder" Or FixedHandle10thSash = "Fixed Handle" Then
            FixedQty = FixedQty + 1
        End If

        ' UnitQty gates the lookup so that no price is fetched when no sash has a fixed handle.
        If FixedQty > 0 Then 'check for fixed and done last
            UnitQty = "Yes"
        End If

        If UnitQty = "Yes" Then
            ' One per-handle price is fetched under attribute "428", keyed by handle type,
            ' hardware colour and the old-pricing flag.
            FixedPrice = LookupPricingAttr(DoorHandleType, "428", DoorStrikeColor, CC_OldPriceUser, PriceBookID)
        End If

        ' The total is per-handle price times count, so FixedPrice 25 with FixedQty 2 gives 50;
        ' with no fixed handles FixedPrice stays 0 and so does the total.
        PriceStyle = (FixedPrice * FixedQty)

        ' A zero or negative total falls through to UnitPrice, which is never changed from 0.
        If PriceStyle > 0 Then
            Return PriceStyle
        End If

        Return UnitPrice
    End Function

    Private Function DoorStrikeColorPrice(ByVal oCommon As VSACommon, ByVal oWindow As Window) As Single
        Dim NewStyle, StrikePrepAstragal, DoorHandleType, DoorStrikeColor, SubCategory, HardwareColor, DoorHardwareItem, PivotCapacityValue As String
        Dim IsExteriorDoor, IsFoldingDoorOrWindow, IsFrenchHinged, IsPivotDoor As Boolean
        Dim VentNumber As Object
        Dim PriceBookID As Integer
        Dim Price As Single
        Dim TempCKBOX As String
        Dim ParentWin As String
        Dim Win As Window
        Dim NoCharge As String

        Dim PriceStyle As Single = 0

        Win = oWindow
        Do Until Not Not (Win.ParentWindow Is Nothing)
            Win = Win.ParentWindow
        Loop

        PriceBookID = GetPriceBookID(oWindow.LibraryObject)

        NoCharge = "Yes"

        TempCKBOX = "N"

        IsExteriorDoor = CC_IsExteriorDoor(oWindow)

        ' A pivot door counts only when the topmost window is not CC_IsVistaLuxeAL.
        IsPivotDoor = False
        If CC_IsPivotDoor(Win) = True And CC_IsVistaLuxeAL(Win) = False Then
            IsPivotDoor = True
        End If


        IsFoldingDoorOrWindow = CC_IsFoldingDoorOrWindow(oWindow)

        IsFrenchHinged = CC_IsFrenchHinged(oWindow)


        ' The variable names do not match the questions: DoorHandleType holds "Door Hardware",
        ' DoorHardwareItem holds "Door Handle Type", and HardwareColor holds "Door Strike Color",
        ' which drives every lookup below.
        DoorHandleType = GetQuestionCurrentBackEndValue(oWindow, "Hardware-Accessories", "Door Hardware", True)

        DoorHardwareItem = GetQuestionCurrentBackEndValue(oWindow, "Hardware-Accessories", "Door Handle Type", True)

        DoorStrikeColor = GetQuestionCurrentBackEndValue(oWindow, "Hardware-Accessories", "Hardware Color", True)

        HardwareColor = GetQuestionCurrentBackEndValue(oWindow, "Hardware-Accessories", "Door Strike Color", True)

        StrikePrepAstragal = GetQuestionCurrentBackEndValue(oWindow, "Hardware-Accessories", "Strike Prep on Astragal", True)


        ' VentNumber is an Object, so with Option Strict Off the comparison and multiplication
        ' below are resolved at run time.
        VentNumber = CSSharedFunctions.CustomValue("ReturnNumberVenting", oCommon, Win)

        ' Only exterior, folding or pivot units reach the pricing branch; any other unit returns
        ' 0.
        If IsExteriorDoor = False And IsFoldingDoorOrWindow = False And IsPivotDoor = False Then
        Else

            ' VB string equality treats Nothing and "" alike, so a blank strike colour, like
            ' "Bright Brass", leaves Price at 0.
            If HardwareColor = Nothing Or HardwareColor = "Bright Brass" Then

            Else
                ' TempCKBOX becomes "Y" only for French hinged units that are not folding, and it
                ' is passed to the lookup as a key.
                If IsFoldingDoorOrWindow = False And IsFrenchHinged = True Then
                    TempCKBOX = "Y"
                End If

                ' This and the next condition both make the same lookup call, so a unit matching
                ' both ends up with the same Price.
                If DoorHandleType = "No Lock - Bore Options w/ 2 Point Flush Bolt" Or DoorHardwareItem = "No Handle - Guts Only" Or DoorHandleType.Contains("Apply Strikes") Or HardwareColor = "Antique Brass" Or HardwareColor = "Smoky Gray" Then
                    Price = LookupPricingAttr(DoorHandleType, "416", TempCKBOX, HardwareColor, PriceBookID)
                End If

                If DoorHandleType = "No Lock - Bore Options w/ 2 Point Flush Bolt" Or DoorHardwareItem = "No Handle - Guts Only" Or DoorHandleType = "Multi-Point Prep Apply Strikes" Or DoorHandleType = "Multi-Point Prep Apply Guts" Or DoorHandleType = "Single Prep Apply Strikes" Or DoorHandleType = "Single Point Prep Apply Guts" Or DoorHandleType = "No Lock - Bore Options w/ 2 Point Flush Bolt" Or DoorHardwareItem = "No Handle - Guts Only" Or DoorHandleType.Contains("Apply Strikes") Then
                    Price = LookupPricingAttr(DoorHandleType, "416", TempCKBOX, HardwareColor, PriceBookID)
                End If

                ' Non-folding, non-French units with more than one vent pay per vent: a price of
                ' 40 with 3 vents gives 120.
                If IsFoldingDoorOrWindow = False And TempCKBOX = "N" And VentNumber > 1 Then
                    Price = Price * VentNumber
                End If

                ' French hinged units are never multiplied by vents, but Antique Brass and Smoky
                ' Gray are looked up again with TempCKBOX "Y".
                If TempCKBOX = "Y" Then
                    If HardwareColor = "Antique Brass" Or HardwareColor = "Smoky Gray" Then
                        Price = LookupPricingAttr(DoorHandleType, "416", TempCKBOX, HardwareColor, PriceBookID)
                    End If
                End If

                ' This runs last, so a "2 Point Flushbolt Prep Apply Guts" unit with a strike prep
                ' on the astragal replaces any earlier Price, including a vent-multiplied one. The
                ' astragal prep is used as the key instead of TempCKBOX.
                If DoorHandleType = "2 Point Flushbolt Prep Apply Guts" And (StrikePrepAstragal = "Multi-Point Prep" Or StrikePrepAstragal = "Single Point Prep") Then
                    Price = LookupPricingAttr(DoorHandleType, "416", StrikePrepAstragal, HardwareColor, PriceBookID)
                End If
            End If
            ' A Price of zero or below falls through to PriceStyle, which stays 0.
            If Price > 0 Then
                Return Price
            End If
        End If
        Return PriceStyle
    End Function

    Private Function BeveledPanelEdgePrice(ByVal oCommon As VSACommon, ByVal oWindow As Window) As Single
        Dim SashMaterialValue, DoorPanelType, HingeSide, CalculatedWidth, CalculatedHeight, CuttingDiagram, TopPanel, MiddlePanel, BottomPanel, SashMaterial, SashMaterial2 As String
        Dim PriceBookID As Integer
        Dim Price, Sash As Single
        Dim HingingSide As String
        Dim ParentWin As String
        Dim Win As Window

        Dim PriceStyle As Single = 0
        Dim UnitQty As Integer = 0

        Win = oWindow
        Do Until Not Not (Win.ParentWindow Is Nothing)
            Win = Win.ParentWindow
        Loop


        PriceBookID = GetPriceBookID(oWindow.LibraryObject)

        ' Unlike the other two functions, these answers come from the topmost window; HingeSide
        ' holds the "Hinging" answer and HingingSide holds the "Operation" answer.
        HingeSide = GetQuestionCurrentBackEndValue(Win, "Unit", "Hinging", True)
        HingingSide = GetQuestionCurrentBackEndValue(Win, "Unit", "Operation", True)
        SashMaterial2 = GetQuestionCurrentBackEndValue(Win, "Unit", "Sash Material", True)

        ' Attribute "358" is looked up by hinging, the sub-unit name and operation, and only the
        ' exact string "True" turns the charge on; any other result, blank included, returns 0.
        SashMaterialValue = PK_LookupAttribute(Win, "358", HingeSide, oWindow.SubUnitName, HingingSide)

        If SashMaterialValue = "True" Then
            ' The price comes from one fixed item name under attribute "0", varying only by the
            ' unit's sash material.
            PriceStyle = LookupPricingAttr("Hardware - Beveled Panel Edge 2017", "0", SashMaterial2, "", PriceBookID)
        End If

        Return PriceStyle
    End Function


End Class
