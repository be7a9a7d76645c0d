' Computes two product prices and provides helpers for window-set geometry and cached query
' results. Both pricing functions climb to the top-level window and call its LookupPricingAttr
' with the price book ID, so rates come from the top assembly and not from the sub-unit being
' priced. They combine answered questions, sizes and those rates, then round the result up. The
' helpers gather typed sub-units, check equal widths, group windows joined by standard factory
' mulls and measure the group's overall size. FillAttributeDataset, GetDataSet and the
' property-bag methods form a cache of result tables kept in PropertyBag and keyed by the SQL
' text.
Imports System.Math
Imports ZALDETIA.DataServices.Settings
Imports ZALDETIA.DataServices
Imports WeltaRia.PKLibrary.SharedLibrary
Imports System.Drawing
Imports TormeVex
Imports WeltaRia.PKLibrary.CommonConstants
Imports System.Data
Imports System.Data.SqlClient
Partial Public Class TaldaNix_2021
    Inherits WeltaRia.VSAPKLibrary
#Region "Ultra Door Jamb Extension"
    ''' <summary>
    ''' Prices the exterior jamb extension per linear foot, with an extra charge for anodized or
    ''' custom exterior finishes. It returns 0 for non-first windows of bow, bay or vinyl groups and
    ''' 999998 when the window has no sub-mull group.
    ''' </summary>
    Private Function UltraDoorJambExtensionPrice(ByVal oCommon As VSACommon, ByVal oWindow As Window) As Single

        Dim oTopParentWindow As Window
        Dim bIsExteriorDoor As Boolean
        Dim bIsBay As Boolean
        Dim bIsBow As Boolean
        Dim bIsVinyl As Boolean
        Dim oSubMullGroup As MullHelpers.SubMullGroup
        Dim iPriblockID As Integer
        Dim sParent1Desc As String

        Dim sglTotal As Single = 0
        Dim sParent2Desc As String
        Dim sParent3Desc As String
        Dim sCasingExtColor As String
        Dim sCasingExtFinish As String
        Dim sExtFinishType As String
        Dim sJambExtColor As String
        Dim sJambExtFinish As String
        Dim sExtColor As String
        Dim sWinOKCasing As String
        Dim sglQ7 As Single = 0
        Dim sCustomPrice As Single = 0
        Dim sglLinearFt As Single
        Dim sAnodCasing As String
        Dim bIsAnodized As Boolean
        Dim bIsCustomFinish As Boolean
        Dim bTransom As Boolean
        Dim bIsSwingingDoorWTransom As Boolean
        Dim sglA As Single

        oTopParentWindow = oWindow

        ' Walks up to the root window, which is the object that serves the pricing lookups below.
        While Not oTopParentWindow.ParentWindow Is Nothing
            oTopParentWindow = oTopParentWindow.ParentWindow
        End While

        iPriblockID = GetPriceBookID(oWindow.LibraryObject)

        sWinOKCasing = "Yes"

        bIsBay = CC_IsBay(oWindow)
        bIsBow = CC_IsCasementBow(oWindow)
        bIsVinyl = CC_IsVinyl(oWindow)

        ' The group is priced once, through its first window. Other members of a bow, bay or vinyl
        ' group leave through Exit Function, which returns the Single default 0, so the group cost
        ' is not counted twice.
        oSubMullGroup = MullHelpers.GetSMGFromWindow(oWindow)
        If Not oSubMullGroup Is Nothing AndAlso oSubMullGroup.WIDs.Count > 0 Then
            If oWindow Is oSubMullGroup.WIDs(0) Then
            Else
                If bIsBow Or bIsBay Or bIsVinyl Then
                    'if not first window in series dont do the entire group twice
                    Exit Function
                End If
            End If
        Else
            ' A window with no sub-mull group, or an empty one, gets this fixed value instead of a
            ' computed price.
            Return 999998
        End If


        bIsAnodized = False
        bIsCustomFinish = False
        bTransom = False

        sCasingExtFinish = GetQuestionCurrentBackEndValue(oWindow, "Species-Finish-Color", "Exterior Casing Finish", True, "")
        sJambExtFinish = GetQuestionCurrentBackEndValue(oWindow, "Species-Finish-Color", "Exterior Frame Finish", True, "")
        sExtFinishType = GetQuestionCurrentBackEndValue(oWindow, "Species-Finish-Color", "Exterior Finish Type", True, "")
        sCasingExtColor = GetQuestionCurrentBackEndValue(oWindow, "Species-Finish-Color", "Exterior Casing/Accessories Color", True, "")
        sJambExtColor = GetQuestionCurrentBackEndValue(oWindow, "Species-Finish-Color", "Exterior Frame Color", True, "")
        sExtColor = GetQuestionCurrentBackEndValue(oWindow, "Species-Finish-Color", "Exterior Color", True, "")

        Dim sOverallExtColor As String
        Dim sOverallExtFinish As String

        ' Finish and color each fall back from casing, to frame, to the general exterior answer.
        ' The first non-empty answer wins. For example, if the casing finish is blank and the
        ' frame finish is "Anodized", the frame finish is used.
        sOverallExtFinish = sCasingExtFinish
        If sOverallExtFinish = "" Then sOverallExtFinish = sJambExtFinish
        If sOverallExtFinish = "" Then sOverallExtFinish = sExtFinishType

        sOverallExtColor = sCasingExtColor
        If sOverallExtColor = "" Then sOverallExtColor = sJambExtColor
        If sOverallExtColor = "" Then sOverallExtColor = sExtColor

        sAnodCasing = ""
        ' Only the Champagne and Auburn anodized colors set bTransom and pick the casing key for
        ' the multiplier lookup. Other anodized colors still count as custom but get no
        ' multiplier. Plain 70% Fluoropolymer counts as custom only when the color contains
        ' "Custom". The Mica variant always counts as custom.
        Select Case sOverallExtFinish
            Case "Anodized"
                bIsAnodized = True
                Select Case sOverallExtColor
                    Case "Champagne"
                        bTransom = True
                        If sAnodCasing <> "Auburn" Then sAnodCasing = "Champagne"
                    Case "Auburn"
                        bTransom = True
                        sAnodCasing = "Auburn"
                End Select
            Case "70% Fluoropolymer", "Mica 70% Fluoropolymer"
                If sOverallExtColor.Contains("Custom") Or sOverallExtFinish = "Mica 70% Fluoropolymer" Then bIsCustomFinish = True
        End Select

        bIsExteriorDoor = CC_IsExteriorDoor(oWindow)

        bIsSwingingDoorWTransom = CC_IsSwingingDoorTransom(oWindow)

        ' The linear footage comes from a custom value function. Both the standard rate and the
        ' custom rate are per-foot values scaled by it.
        sglLinearFt = CSSharedFunctions.CustomValue("CalculateBoxSizePerFt", oCommon, oWindow)

        sParent2Desc = "Standard"
        sParent1Desc = "-"
        sParent3Desc = "-"
        ' Base charge is the "Standard" rate of attribute 633 times the footage. For example, a
        ' rate of 4.00 over 10 ft gives 40.00.
        sglTotal = oTopParentWindow.LookupPricingAttr(sParent2Desc, "633", sParent1Desc, sParent3Desc, iPriblockID)
        sglTotal = sglTotal * sglLinearFt

        If bIsAnodized = True Or bIsCustomFinish = True Then
            sParent2Desc = "Custom"
            ' The custom surcharge uses the "Custom" row of the same attribute. For anodized
            ' Champagne or Auburn it is then multiplied by the attribute 22 factor for that color.
            ' Example: custom 2.00 × 10 ft = 20, factor 1.5 gives 30, so the total is 40 + 30 =
            ' 70.
            sCustomPrice = oTopParentWindow.LookupPricingAttr(sParent2Desc, "633", sParent1Desc, sParent3Desc, iPriblockID)
            sCustomPrice = sCustomPrice * sglLinearFt
            If bIsAnodized = True Then
                If bTransom = True Then
                    sglA = oTopParentWindow.LookupPricingAttr(sAnodCasing, "22", sParent1Desc, sParent3Desc, iPriblockID)
                    sglQ7 = sCustomPrice * sglA
                    sCustomPrice = sglQ7
                End If
            End If

        End If

        '** Add price if necessary
        sglTotal = sglTotal + sCustomPrice

        ' The sum is rounded up in 0.05 steps before it is returned.
        sglTotal = SharedLibrary.MathHelpers.Round(sglTotal, 0.05, GeneralMath.RoundDirection.Up)
        Return sglTotal


    End Function

#End Region

#Region "Pivot Door"
    ''' <summary>
    ''' Prices a pivot door as the sum of several parts: a frame and a sash curve built from the
    ''' first sash's width plus height, glass by area, labor, size surcharges, hardware and stile or
    ''' rail modifications. A loose frame or loose sash replaces the sum with its own subset of
    ''' parts. An "other shape" unit returns 0.
    ''' </summary>
    Private Function PivotDoorBasePrice(ByVal ocommon As WeltaRia.VSACommon, ByVal oWindow As WeltaRia.Window) As Single
        Dim sglW1 As Single
        Dim oSubUnits As WindowList

        Dim iPriblockID As Integer

        Dim sDesc2 As String
        Dim sModifyStilesRails As String
        Dim sModifyIntermediateRails As String
        Dim sModifyIntermediateStiles As String

        Dim sglQ1 As Single = 0

        Dim bIsLooseFrame As Boolean

        Dim sglQ2 As Single = 0

        Dim sglQ4 As Single = 0

        Dim sglQ10 As Single = 0

        Dim sglQ11 As Single = 0
        Dim bIsLooseSash As Boolean
        Dim sglQ16 As Single = 0
        Dim bIsCustomSize As Boolean
        Dim sglQ17 As Single = 0
        Dim bIsOtherShape As Boolean

        Dim sglH19 As Single = 0
        Dim sglH20 As Single = 0
        Dim dblG20 As Double
        Dim dblHA As Double
        Dim sglC28 As Single = 0

        Dim sGridA5 As Single
        Dim sGridB5 As Single
        Dim sGridC5 As Single
        Dim sGridA6 As Single
        Dim sGridB6 As Single
        Dim sGridC6 As Single
        Dim sAdjustment As Single

        Dim sRangeKey As String

        Dim sHardwareType As String
        Dim sPanelStyle As String
        Dim oHT As Dimension
        Dim oIRT As Dimension
        Dim oIST As Dimension

        Dim dblX As Double
        Dim dblX2 As Double

        Dim sngPrice2 As Single
        Dim sngColumn1 As Single
        Dim sngColumn2 As Single
        Dim sngPrice As Single
        Dim oTopParentWindow As Window
        Dim iMultiplier As Integer
        Dim oSubUnitsOfWindow As List(Of AWindow)
        Dim oAWindow As AWindow

        iPriblockID = GetPriceBookID(oWindow.LibraryObject)

        Dim sPivotLocation As String

        Dim sglH3 As Single

        Dim sglI19 As Single

        Dim PivotMsg As String


        oTopParentWindow = oWindow

        While Not oTopParentWindow.ParentWindow Is Nothing
            oTopParentWindow = oTopParentWindow.ParentWindow
        End While

        '** Initializations
        sngPrice2 = 0

        ' These are the exponents for the cube and square terms of the size curve.
        dblX = 3
        dblX2 = 2
        oAWindow = CType(oTopParentWindow, AWindow)


        iMultiplier = 0

        ' Each sub-unit of the top window whose name holds "Intermediate Stile" or "Intermediate
        ' Rail" adds one to the multiplier. The count later scales the ModifyPanelStyle charge.
        For Each oSubUnit As AWindow In CommonConstants.FindSubUnits(oAWindow, "")
            If oSubUnit.SubUnitName.Contains("Intermediate Stile") Or oSubUnit.SubUnitName.Contains("Intermediate Rail") Then
                iMultiplier = iMultiplier + 1
            End If
        Next

        sModifyStilesRails = "No"
        ' Each Modify answer is read from the top window's dimensions. It counts only when both
        ' the dimension and its current answer are visible. Otherwise it stays "No". Any one "Yes"
        ' adds the ModifyStilesRails charge once.
        oHT = oAWindow.Dimensions.Item("Modify Stiles and Rails")
        If Not oHT Is Nothing Then
            If oHT.Visible = True Then
                If Not oHT.CurrentAnswer Is Nothing Then
                    If oHT.CurrentAnswer.Visible = True Then
                        sModifyStilesRails = oHT.CurrentAnswer.ToString
                    End If
                End If
            End If
        End If
        sModifyIntermediateRails = "No"
        oIRT = oAWindow.Dimensions.Item("Modify Intermediate Rails")
        If Not oIRT Is Nothing Then
            If oIRT.Visible = True Then
                If Not oIRT.CurrentAnswer Is Nothing Then
                    If oIRT.CurrentAnswer.Visible = True Then
                        sModifyIntermediateRails = oIRT.CurrentAnswer.ToString
                    End If
                End If
            End If
        End If
        sModifyIntermediateStiles = "No"
        oIST = oAWindow.Dimensions.Item("Modify Intermediate Stiles")
        If Not oIST Is Nothing Then
            If oIST.Visible = True Then
                If Not oIST.CurrentAnswer Is Nothing Then
                    If oIST.CurrentAnswer.Visible = True Then
                        sModifyIntermediateStiles = oIST.CurrentAnswer.ToString
                    End If
                End If
            End If
        End If

        bIsLooseFrame = CC_IsLooseFrame(oWindow)

        bIsLooseSash = CC_IsLooseSash(oWindow)

        bIsCustomSize = CC_IsCustomSizeUnit(oWindow)

        sPivotLocation = GetQuestionCurrentBackEndValue(oWindow, "Hardware-Accessories", "Pivot Point Location (From Outside of Frame)", True, "")
        sHardwareType = GetQuestionCurrentBackEndValue(oWindow, "Hardware-Accessories", "Door Hardware", True, "")
        sPanelStyle = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Panel Style", True, "")


        bIsOtherShape = CC_IsOtherShape(oWindow)
        If bIsOtherShape = True Then
            Return 0
        End If

        ' At least one sash sub-unit must exist, because the first sash's width and height drive
        ' the size curve, the width bands, the height bands and the oversize test.
        oSubUnits = oWindow.SubUnits.GetByType(SubUnitTypes.Sash)

        sglW1 = oSubUnits(0).Width
        sglH19 = oSubUnits(0).Height

        ' The curve variable is width plus height. For example, 30 + 80 = 110, which gives a cube
        ' of 1,331,000 and a square of 12,100.
        sglH20 = sglW1 + sglH19
        dblG20 = sglH20 ^ dblX
        dblHA = sglH20 ^ dblX2


        ' Width bands are: up to 36 is Range1, up to 42 is Range2, up to 48 is Range3, and
        ' anything above is Range4. Each boundary value belongs to the lower band, so 36 is
        ' Range1.
        If sglW1 <= 36 Then
            sRangeKey = "Range1"
        ElseIf sglW1 <= 42 Then
            sRangeKey = "Range2"
        ElseIf sglW1 <= 48 Then
            sRangeKey = "Range3"
        Else
            sRangeKey = "Range4"
        End If

        sDesc2 = "UIcharge1"
        sGridA5 = oTopParentWindow.LookupPricingAttr(sRangeKey, "1753", sDesc2, "Frame", iPriblockID)
        sDesc2 = "UIcharge2"
        sGridB5 = oTopParentWindow.LookupPricingAttr(sRangeKey, "1753", sDesc2, "Frame", iPriblockID)
        sDesc2 = "UIcharge3"
        sGridC5 = oTopParentWindow.LookupPricingAttr(sRangeKey, "1753", sDesc2, "Frame", iPriblockID)
        sDesc2 = "Adjustment"
        sAdjustment = oTopParentWindow.LookupPricingAttr(sRangeKey, "1753", sDesc2, "Frame", iPriblockID)
        ' Frame price is A·s³ + B·s² + C·s + Adjustment, where s is width plus height. The
        ' coefficients come from the "Frame" rows for the width band.
        sngPrice = sGridA5 * dblG20 + sGridB5 * dblHA + sGridC5 * sglH20 + sAdjustment

        sDesc2 = "UIcharge1"
        sGridA6 = oTopParentWindow.LookupPricingAttr(sRangeKey, "1753", sDesc2, "Sash", iPriblockID)
        sDesc2 = "UIcharge2"
        sGridB6 = oTopParentWindow.LookupPricingAttr(sRangeKey, "1753", sDesc2, "Sash", iPriblockID)
        sDesc2 = "UIcharge3"
        sGridC6 = oTopParentWindow.LookupPricingAttr(sRangeKey, "1753", sDesc2, "Sash", iPriblockID)
        sDesc2 = "Adjustment"
        sAdjustment = oTopParentWindow.LookupPricingAttr(sRangeKey, "1753", sDesc2, "Sash", iPriblockID)
        ' The sash curve uses the "Sash" rows. It is skipped, leaving 0, when the panel style
        ' contains "Custom".
        If sPanelStyle.Contains("Custom") = False Then
            sngPrice2 = sGridA6 * dblG20 + sGridB6 * dblHA + sGridC6 * sglH20 + sAdjustment
        End If

        sglQ2 = 0
        PivotMsg = ""

        ' Glass is priced per square foot for each glass sub-unit. The rate is keyed by the
        ' thickness string that CustomString returns for that unit. For example, 24 × 36 in gives
        ' 864 / 144 = 6 sq ft.
        oSubUnitsOfWindow = CommonConstants.FindSubUnits(oAWindow, "Glass")
        For Each oSubUnit As AWindow In oSubUnitsOfWindow

            sngColumn1 = CSng(SharedLibrary.MathHelpers.Round(oSubUnit.Width, 0.0001, GeneralMath.RoundDirection.Nearest))
            sngColumn2 = CSng(SharedLibrary.MathHelpers.Round(oSubUnit.Height, 0.0001, GeneralMath.RoundDirection.Nearest))

            PivotMsg = CustomString("CalculateStandardUnitGlassBaseThickness", ocommon, oSubUnit)

            sglQ2 = (sngColumn1 * sngColumn2) / 144
            sglQ4 = sglQ4 + (sglQ2 * oTopParentWindow.LookupPricingAttr("Glass", "1753", PivotMsg, "-", iPriblockID))

        Next


        sglC28 = oTopParentWindow.LookupPricingAttr("LaborUnit", "1753", "-", "-", iPriblockID)
        If sModifyStilesRails = "Yes" Or sModifyIntermediateRails = "Yes" Or sModifyIntermediateStiles = "Yes" Then
            sglQ10 = oTopParentWindow.LookupPricingAttr("ModifyStilesRails", "1753", "-", "-", iPriblockID)
        End If
        sglQ11 = iMultiplier * oTopParentWindow.LookupPricingAttr("ModifyPanelStyle", "1753", "-", "-", iPriblockID)

        If bIsCustomSize = True Then
            sglQ16 = oTopParentWindow.LookupPricingAttr("NonStandardSize", "1753", "-", "-", iPriblockID)
        End If

        ' The oversize charge applies above 60 in wide or above 120 in high, measured on the first
        ' sash.
        If sglW1 > 60 Or sglH19 > 120 Then
            sglQ17 = oTopParentWindow.LookupPricingAttr("OverSized", "1753", "-", "-", iPriblockID)
        End If

        ' A loose frame or loose sash scales labor, the non-standard size charge and the oversize
        ' charge by its own labor factor. A loose frame takes precedence when both flags are set.
        If bIsLooseFrame = True Then
            sglC28 = sglC28 * oTopParentWindow.LookupPricingAttr("LaborFrame", "1753", "-", "-", iPriblockID)
            sglQ16 = sglQ16 * oTopParentWindow.LookupPricingAttr("LaborFrame", "1753", "-", "-", iPriblockID)
            sglQ17 = sglQ17 * oTopParentWindow.LookupPricingAttr("LaborFrame", "1753", "-", "-", iPriblockID)
        ElseIf bIsLooseSash = True Then
            sglC28 = sglC28 * oTopParentWindow.LookupPricingAttr("LaborSash", "1753", "-", "-", iPriblockID)
            sglQ16 = sglQ16 * oTopParentWindow.LookupPricingAttr("LaborSash", "1753", "-", "-", iPriblockID)
            sglQ17 = sglQ17 * oTopParentWindow.LookupPricingAttr("LaborSash", "1753", "-", "-", iPriblockID)
        End If


        ' Height bands for the hardware rates are: up to 80 is Range1, up to 84 is Range2, up to
        ' 96 is Range3, up to 108 is Range4, and above is Range5.
        If sglH19 <= 80 Then
            sRangeKey = "Range1"
        ElseIf sglH19 <= 84 Then
            sRangeKey = "Range2"
        ElseIf sglH19 <= 96 Then
            sRangeKey = "Range3"
        ElseIf sglH19 <= 108 Then
            sRangeKey = "Range4"
        Else
            sRangeKey = "Range5"
        End If


        sglH3 = oTopParentWindow.LookupPricingAttr(sRangeKey, "1753", "Pivot Hardware", "-", iPriblockID)

        sglI19 = 0

        ' The extra hardware charge applies only to the two lock types named here or to hardware
        ' containing "Apply Guts". Otherwise it stays 0.
        If sHardwareType = "Multi-Point Lock" Or sHardwareType = "Single Point Lock" Or sHardwareType.Contains("Apply Guts") Then
            sglI19 = oTopParentWindow.LookupPricingAttr(sRangeKey, "1753", "Hardware", "-", iPriblockID)
        End If

        ' The VistaLuxe factor scales the frame curve, the sash curve and labor before they are
        ' summed.
        If CC_IsVistaLuxe(oWindow) Then
            sglQ1 = sglQ1 * oTopParentWindow.LookupPricingAttr("Vistaluxe", "1753", "-", "-", iPriblockID)
            sngPrice = sngPrice * oTopParentWindow.LookupPricingAttr("Vistaluxe", "1753", "-", "-", iPriblockID)
            sngPrice2 = sngPrice2 * oTopParentWindow.LookupPricingAttr("Vistaluxe", "1753", "-", "-", iPriblockID)
            sglC28 = sglC28 * oTopParentWindow.LookupPricingAttr("Vistaluxe", "1753", "-", "-", iPriblockID)
        End If


        sglQ1 = sngPrice + sngPrice2 + sglQ4 + sglC28 + sglQ17 + sglQ16 + sglH3 + sglI19 + sglQ10 + sglQ11

        If sPivotLocation = "Specify" Then
            sglQ1 = sglQ1 + oTopParentWindow.LookupPricingAttr("Pivot", "1753", "-", "-", iPriblockID)
        End If

        ' These branches overwrite the full total rather than adjusting it. A loose frame keeps
        ' only the frame, labor and size charges. A loose sash keeps sash, glass, labor,
        ' modification and size charges. Because of the overwrite, the pivot-location charge added
        ' above is not carried into either case.
        If (bIsLooseFrame = True) Then
            sglQ1 = sngPrice + sglC28 + sglQ16 + sglQ17
        ElseIf (bIsLooseSash = True) Then
            sglQ1 = sngPrice2 + sglQ4 + sglC28 + sglQ11 + sglQ10 + sglQ17 + sglQ16
        End If

        ' The final price is rounded with step 1 and direction Up.
        sglQ1 = SharedLibrary.MathHelpers.Round(sglQ1, 1, GeneralMath.RoundDirection.Up)

        Return sglQ1

    End Function
#End Region
    'Get all sub-units in a specific subunit
    Private Function GetAllSubUnitsInSlabByType(ByVal oParentSlab As AWindow, SubUnitType As SubUnitTypes) As WindowList
        ' Searches at most four levels below the slab. A matching unit is added and its children
        ' are not searched. Matches deeper than the fourth level are not returned.
        Dim oWinList As WindowList
        oWinList = New WindowList

        For Each oSubUnit1 As AWindow In oParentSlab.SubUnits
            If oSubUnit1.SubUnitType = SubUnitType Then
                oWinList.Add(oSubUnit1)
            Else
                For Each oSubUnit2 As AWindow In oSubUnit1.SubUnits
                    If oSubUnit2.SubUnitType = SubUnitType Then
                        oWinList.Add(oSubUnit2)
                    Else
                        For Each oSubUnit3 As AWindow In oSubUnit2.SubUnits
                            If oSubUnit3.SubUnitType = SubUnitType Then
                                oWinList.Add(oSubUnit3)
                            Else
                                For Each oSubUnit4 As AWindow In oSubUnit3.SubUnits
                                    If oSubUnit4.SubUnitType = SubUnitType Then
                                        oWinList.Add(oSubUnit4)
                                    End If
                                Next
                            End If
                        Next
                    End If
                Next
            End If
        Next
        Return oWinList
    End Function
    'Check if all Window List items have same width
    Private Shared Function ValidateAllWindowsInWindowListAreTheSameWidth(ByVal oWList As WindowList) As Boolean
        ' The list must hold at least one window, because the first width is the reference. Two
        ' widths are treated as equal when they differ by less than 0.0001.
        Dim sglCompareWidth As Single
        sglCompareWidth = oWList(0).Width
        For Each oW As Window In oWList
            'this check should account for floating point data
            'if difference is less than 1/10000 it is considered the same
            If Math.Abs(oW.Width - sglCompareWidth) < 0.0001 Then
                'OK condition - if True do nothing  
            Else
                'Not OK - return false
                Return False
            End If
        Next
        'all windows have the same width - return true
        Return True
    End Function
    'Creates Multi-Wide Window List
    Private Shared Function CreateMultiWideWindowList(ByVal oWS As Windowset, ByVal oW As Window) As WindowList
        ' Builds the group from the master window outward. A window joins when its width exactly
        ' equals the master's and it shares a standard factory mull with any window already in the
        ' group.
        Dim oDestinationList As New WindowList
        Dim oWorkerList As New WindowList

        'Create Worker List by first adding master window
        oWorkerList.Add(oW)
        'Iterate Windowset to get all identically sized and shaped and positioned windows
        For zzz As Integer = 0 To oWS.Windows.Count - 1
            'Iterate Windowset
            For Each oW1 As AWindow In oWS.Windows
                Dim blnDoubleWindow As Boolean = False
                ' Windows already in the worker list are skipped, so each one is added at most
                ' once.
                For iCount As Integer = 0 To oWorkerList.Count - 1
                    'check against windows already selected and added to the worker list
                    If oW1 Is oWorkerList(iCount) Then
                        blnDoubleWindow = True
                        Exit For
                    End If
                Next
                'check if not already added to the worker list
                If blnDoubleWindow = False Then
                    'check if identically sized
                    If oW1.Width = oW.Width Then
                        'check if sharing a mull
                        For Each oMyWindow As AWindow In oWorkerList
                            'if the windows share a mull
                            'add to worker list
                            If Not VerifyCommonMull(oW1.LeftMulls, oMyWindow.RightMulls, "StandardFactoryMull") Then
                                'check for mulls the opposite direction
                                If VerifyCommonMull(oW1.RightMulls, oMyWindow.LeftMulls, "StandardFactoryMull") Then
                                    GoTo AddWindow
                                ElseIf VerifyCommonMull(oW1.TopMulls, oMyWindow.BottomMulls, "StandardFactoryMull") Then
                                    GoTo AddWindow
                                ElseIf VerifyCommonMull(oW1.BottomMulls, oMyWindow.TopMulls, "StandardFactoryMull") Then
                                    GoTo AddWindow
                                Else
                                    Continue For
                                End If
                            End If
AddWindow:
                            oWorkerList.Add(oW1)
                            ' After adding, the loop stops comparing against other group members.
                            ' It must, because the worker list it iterates has just changed.
                            Exit For
                        Next
                    End If
                End If
            Next
        Next
        'Clean-up worker list - place windows in exact order from windowset
        For Each oOriginalWindow As AWindow In oWS.Windows
            For Each oCleanedupWindow As AWindow In oWorkerList
                If oOriginalWindow Is oCleanedupWindow Then
                    oDestinationList.Add(oCleanedupWindow)
                End If
            Next
        Next
        Return oDestinationList
    End Function
    'Verifies if sharing specific mulls between windows
    Private Shared Function VerifyCommonMull(ByVal oMullList1 As MullList, ByVal oMullList2 As MullList, strMullOption As String) As Boolean
        ' Two windows share a mull only when the same Mull object appears in both lists. An option
        ' containing "StandardFactoryMull" also requires a factory mull whose selected option is
        ' "Standard Mull". "FactoryMull" requires only the type. With any other option, or no
        ' shared mull, the function ends and returns the Boolean default, False.
        For Each oMull1 As Mull In oMullList1
            For Each oMull2 As Mull In oMullList2
                If oMull1 Is oMull2 Then
                    If (strMullOption.Contains("StandardFactoryMull")) Then
                        If oMull1.MullType.ToString = "FactoryMull" Then
                            If Not oMull1.SelectedMullOption Is Nothing Then
                                If oMull1.SelectedMullOption.BackendName = "Standard Mull" Then
                                    Return True
                                End If
                            End If
                        End If
                    ElseIf strMullOption = "FactoryMull" Then
                        If oMull1.MullType.ToString = "FactoryMull" Then
                            Return True
                        End If
                    End If
                End If
            Next
        Next
    End Function
    Private Shared Sub GetTotalWindowListWidthHeight(ByVal oWList As WindowList, ByRef sWidth As Single, ByRef sHeight As Single)
        ' The ±9999 starting values frame the bounding box. An empty list leaves both outputs at
        ' -19998, and coordinates beyond ±9999 are not reached by these starting values.
        Dim sMinX As Single = 9999, sMaxX As Single = -9999
        Dim sMinY As Single = 9999, sMaxY As Single = -9999
        For Each o_W As Window In oWList
            If sMinX > o_W.StartX Then sMinX = o_W.StartX
            If sMinY > o_W.StartY Then sMinY = o_W.StartY
            ' Returns the span of the combined rectangles. For example, windows at X 0 width 30
            ' and X 30 width 36 give a width of 66.
            If sMaxX < o_W.StartX + o_W.Width Then sMaxX = o_W.StartX + o_W.Width
            If sMaxY < o_W.StartY + o_W.Height Then sMaxY = o_W.StartY + o_W.Height
        Next
        sWidth = sMaxX - sMinX
        sHeight = sMaxY - sMinY
    End Sub
    Private Sub FillAttributeDataset(ByVal strSQL As String, ByRef oDT As DataTable)
        '*******************************************************
        '* Utility function to fill the given dataset object   *
        '* with the attribute values from the given sql string *
        '* The dataset object passed in is filled by reference *
        '* i.e no need to worry about the result               *
        '*******************************************************

        Dim bRetrieveFlag As Boolean = True
        ' Looks first in the property bag under the SQL text. A hit assigns the cached table to
        ' oDT and skips the database.
        Dim oDS As Object

        Dim oPKDataAccess As PKDataAccess

        '* Retrieve from property bag
        oDS = GetDataSet(strSQL)

        If Not IsNothing(oDS) Then

            ' If the assignment fails, the exception is swallowed and bRetrieveFlag stays True, so
            ' the query is run instead.
            Try
                '* Set a reference to the passed data
                oDT = oDS

                '* Remember that there was no need to retrieve from the db
                bRetrieveFlag = False
            Catch ex As Exception
                '* No data 
            End Try
        End If

        If bRetrieveFlag = True Then
            '* Retrieve from db
            oPKDataAccess = New PKDataAccess(Me)

            ' Only the first table of the result is used. When the query returns no tables, oDT
            ' keeps the value the caller passed in.
            Dim bStatus As DataSet = oPKDataAccess.ExecuteQuery(strSQL)

            If Not bStatus Is Nothing AndAlso bStatus.Tables.Count > 0 Then

                oDT = bStatus.Tables(0)

            End If

            '* Cache it in the property bag
            AddToPropertyBag(PropertyBag, strSQL, oDT)

        End If

    End Sub

#Region "Dataset search"
    ''' <summary>
    ''' Returns the cached table for the given key, or Nothing when the key is absent or PropertyBag
    ''' is Nothing. The local array built here is not passed anywhere.
    ''' </summary>
    Private Function GetDataSet(ByVal Model As String) As Object
        Dim ths As Object()
        Dim oDSet As Object


        ReDim ths(1)
        ths(0) = PropertyBag
        ths(1) = Model


        oDSet = Me.FindProperty(PropertyBag, Model)

        Return oDSet
    End Function


#End Region

#Region "VSA Property Bag"
    ''' <summary>
    ''' Overwrites an existing key instead of calling Hashtable.Add, because Add throws when the key
    ''' is already present. A Nothing key still throws from the Hashtable.
    ''' </summary>
    Public Sub AddToPropertyBag(ByVal APropertyBag As System.Collections.Hashtable, _
                ByVal Key As Object, ByVal Value As Object)

        '* Add to property bag
        If APropertyBag.Contains(Key) Then
            '* if property is there updat it
            APropertyBag.Item(Key) = Value
        Else
            '* Add it
            APropertyBag.Add(Key, Value)
        End If

    End Sub

    ''' <summary>
    ''' Returns Nothing when the bag is Nothing or the key is missing, since Hashtable's indexer
    ''' returns Nothing for absent keys.
    ''' </summary>
    Public Function FindProperty(ByVal APropertyBag As System.Collections.Hashtable, _
                        ByVal FindKey As Object) As Object
        Dim oDataset As Object = Nothing

        '* Find property value
        If Not IsNothing(APropertyBag) Then
            oDataset = APropertyBag.Item(FindKey)
        End If

        Return oDataset

    End Function
#End Region

End Class
