' Walks every window in the quote context, each of its multilevel bills of material and each part,
' and writes ordering instructions onto matching parts: price, cost, EDI header, line and
' configuration values, lead times and, for special-order parts, purchase descriptions. A
' door-unit part, matched by exact ID, takes its values from the window's Unit and
' Hardware-Accessories answers and from the parent wrapping's Casing-Jambs-Trim answers. Its price
' is a panel cost read from the attribute table plus add-on costs from the window's pricing
' lookups. After a bill's own parts are scanned, its child bills named Panel…, Loose Glass or
' Loose Component Parts are scanned for slab, glass, saddle and dentil shelf parts. Each of those
' gets component codes, a price and a lead time worked out from the same answers. Option Strict
' Off is relied on throughout for implicit string, number and Boolean conversions.
Option Strict Off
Option Explicit On

Imports WeltaRia
Imports ZALDETIA.DataAccessInterface
Imports TormeVex
Imports ZALDETIA.WindowClassLibrary


Partial Public Class BillOfMaterials
    Inherits GeneratedScript_BillOfMaterials

#Region "EDI"
    ''' <summary>
    ''' Common is the only input, and its Windows collection drives every loop. Nothing is returned:
    ''' all output goes onto the matched parts through AddNewPartInstruction and the two
    ''' special-order helpers called near the end of each branch.
    ''' </summary>
    Private Sub EDIInstructions_FiberglassPanels(ByVal Common As VSACommon)
        'Adds EDI instructions to the special order door unit and to its slab, glass, saddle and dentil shelf parts

        Dim w As AWindow
        ' The bill being scanned. Its Name also picks left or right hanging for paired AL/AR
        ' units, and the same object is enumerated a second time for its child bills.
        Dim mlb As MultilevelBom
        Dim part As MultilevelBomPart
        ' Counts matching slab, glass, saddle and dentil shelf parts in the current bill and is
        ' reset for each bill. For Loose Component Parts it stands in for the slab's position,
        ' because those parts carry no Panel number in their bill name.
        Dim DoorItemCount As Single
        ' Integer book number from the quote. Option Strict Off converts the ToString result back
        ' to Integer on assignment, and every LookupPricingAttr call in the door-unit section
        ' passes it.
        Dim PriceBook As Integer

        'Door unit answers
        Dim SashMaterial As String
        Dim PanelType As String
        Dim PanelGrain As String
        Dim PanelWithGlass As String
        Dim DecorativeGlassDesign As String
        Dim PanelStyle As String
        Dim NominalSize As String
        Dim Hinging As String
        Dim Operation As String
        Dim DoorHardware As String
        Dim Boring As String
        Dim DeadlockBore As String
        Dim EdgeBore As String
        Dim EdgeBoreSize As String
        Dim StrikeType As String
        Dim HingeType As String
        Dim HingeColor As String
        Dim NumberOfSpringHinges As String
        Dim JambDepthAnswer As String
        Dim DoorSill As String
        Dim SillType As String
        Dim ExtCasingAccessories As String
        Dim PanelCost As String
        ' Nominal Size with its last four characters removed. It is the size half of the Attr2
        ' pattern in the door-unit price query.
        Dim NominalSizeWithoutPanelCost As String
        ' Three characters cut out of Nominal Size. They are matched after the final :: in the
        ' Attr3 pattern of the price query.
        Dim CasingSize As String
        Dim CallWidth As String
        Dim CallHeight As String
        ' Raw height from the CalculateSashOSMHeight custom value. It is used only when the Call
        ' Height answer is Custom, and then only after rounding to a sixteenth.
        Dim CutDownHeight As Single
        ' Taken from the windowset's Number of Panels Wide question when both exist. Otherwise it
        ' keeps whatever value it already had.
        Dim PanelsWide As Single
        ' Smallest parsed call height found so far that is still above the window height. It
        ' starts at 999 so that any real candidate beats it on the first comparison.
        Dim CallHeight_Answer As Single
        Dim HeightAnswer As Answer
        ' A call-height HelpDescription with BSH and double quotes stripped, so that Frac2Num sees
        ' only the measurement text.
        Dim Temp As String

        'Door unit lookup and pricing
        Dim cmd As String
        Dim dt As DataTable
        Dim dr As DataRow
        ' Attr3 text of the last row the price query returns, later split on :: to reach the cost
        ' field.
        Dim LookupText As String
        Dim Splitvalue() As String
        ' Starts as the numeric panel cost and then becomes the running total of jamb, threshold,
        ' hinge, deadbolt, strike plate and sill costs.
        Dim UnitCost As Single
        Dim JambCost As Single
        Dim Threshold As Single
        Dim HingeCost As Single
        Dim DeadboltCost As Single
        Dim StrikePlateCost As Single
        Dim SillCost As Single

        'Door unit EDI values
        Dim SO_PartNumber As String
        Dim SO_RuleSet As String
        Dim SO_Profile As String
        Dim SO_NameSpace As String
        Dim BillToCustomerNumber As String
        Dim ShipTo As String
        Dim SO_Company As String
        Dim SO_Customer As String
        Dim SO_ShirpToAddressID As String
        Dim SO_ErpID As String
        Dim SO_UOM As String
        Dim SO_InstanceID As String
        Dim SO_ApplicationID As String
        Dim SO_ServiceUrl As String
        Dim SO_OSWS As String
        Dim InstallType As String
        Dim EDI_Slab_Front_ProdLine As String
        Dim SO_ExtUnitType As String
        Dim SO_Caming As String
        Dim SO_Style As String
        Dim DoorSeries As String
        Dim SO_GrilleColor As String
        Dim SO_BlindOption As String
        Dim EDI_Blinds As Boolean
        Dim SO_Texture As String
        Dim SO_GlassCount As String
        Dim GlassOption As String
        ' Becomes True only when Door Hardware is the display-bore-options answer. The backset and
        ' diameter codes beside it keep their N placeholder otherwise.
        Dim LatchBore As Boolean
        Dim IDB_BoringBackset As String
        Dim DeadBoltBore As Boolean
        Dim DeadBoltBoreBackset As String
        Dim IDB_BoringDiameter As String
        Dim CloserPrep As Boolean
        Dim ExtJambAdd As String
        Dim ExtJambType As String
        Dim FireLabelJamb As String
        Dim FireLabel As String
        Dim SO_GrilleOption As String
        Dim HingeFinish As String
        Dim IDB_BoringType As String
        Dim SO_EDIHangingType As String
        Dim SO_MultiLock As String
        Dim SO_PreFinishSame As String
        Dim SO_SlabPreFinish As String
        ' Three-digit text code: whole inches times 100 plus the fraction in sixteenths. For
        ' example, an answer starting 4 and containing 9/16 gives 400 + 9 = 409.
        Dim JambDepth As String
        ' Sill code built from swing direction, sill kind and finish, such as ADJISBZ. It stays
        ' empty when no pairing matches, and it also decides which sill cost is looked up.
        Dim SillThreshold As String
        ' Width sent to EDI in inches. Double-width call sizes map to one slab's width, so 4-0 (48
        ' in) gives 24.
        Dim UnitSize As String
        ' 80, 84 or 96 for the 6-8, 7-0 and 8-0 call heights. It stays empty for any other call
        ' height, and for Custom it comes from the nearest larger standard height.
        Dim Dim_WSC_Height As String
        ' True only for a Custom call height. It gates the CutDownValue instruction together with
        ' the CallHeight test.
        Dim CutDownWSC As Boolean
        Dim CutDownValue As Single
        Dim JambPreFinish As Boolean
        Dim JambReinforcePlate As Boolean
        Dim Peep As Boolean
        Dim SillSupport As Boolean
        Dim TransomYN As Boolean
        Dim WeatherStripSweepColor As String

        'Slab, glass, saddle and dentil shelf parts
        Dim PanelBom As MultilevelBom
        Dim PanelPart As MultilevelBomPart
        Dim SlabPriceBook As Integer
        Dim SlabSashMaterial As String
        Dim SlabPanelType As String
        Dim SlabPanelGrain As String
        Dim SlabPanelWithGlass As String
        Dim SlabDecorativeGlassDesign As String
        Dim SlabPanelStyle As String
        Dim CustomPanelStyle As String
        ' The Unit question group, used only to read Custom Panel Style text when both the group
        ' and that question are visible.
        Dim UnitGroup As QuestionGroup
        Dim CustomStyleQuestion As Question
        Dim SlabUnitType As String
        Dim CamingColor As String
        Dim GlassSize As String
        Dim SlabHinging As String
        Dim SlabOperation As String
        Dim DentilShelfOnExterior As String
        Dim SO_LockType As String
        Dim SashExt As String
        Dim SashInt As String
        Dim ExtColor As String
        Dim IntColor As String
        Dim SlabNominalSize As String
        Dim SlabPanelCost As String
        Dim SlabNominalSizeWithoutPanelCost As String
        Dim SlabCasingSize As String
        Dim KDoor1CutDown As Boolean
        Dim KDoor2CutDown As Boolean
        ' Whether a door saddle is created for the window. On the panel price it decides whether a
        ' saddle stain amount is subtracted.
        Dim EDI_Saddle As Boolean
        Dim SlabCallWidth As String
        Dim SlabCallHeight As String
        Dim SlabCutDownHeight As Single
        Dim SlabPanelsWide As Single
        Dim SlabTable As DataTable
        Dim SlabRow As DataRow
        Dim SlabLookupText As String
        Dim SlabCmd As String

        Dim SlabPartNumber As String
        Dim SlabRuleSet As String
        Dim SlabProfile As String
        Dim SlabNameSpace As String
        Dim SlabBillTo As String
        Dim SlabShipToAddressID As String
        Dim SlabCompany As String
        Dim SlabShipTo As String
        Dim SlabExtUnitType As String
        Dim SlabErpID As String
        Dim SlabUOM As String
        Dim SlabInstallType As String
        Dim SlabConfigType As String
        Dim SlabInstanceID As String
        Dim SlabApplicationID As String
        Dim SlabServiceUrl As String
        Dim SlabOSWS As String
        Dim SlabCutDown As Boolean
        Dim SlabCutDownValue As Single
        ' SL for the 1-0 and 1-2 sidelite widths and DOOR otherwise. It is sent as DC_SlabType on
        ' special-order component parts.
        Dim SO_ExtUnitLine As String
        Dim SlabWidth As String
        Dim WSC_Height As String
        Dim SlabHangingType As String
        Dim SlabTexture As String
        Dim SlabTFGrain As String
        Dim SlabGlass As String
        Dim SlabGlassOption As String
        Dim SlabDoorSeries As String
        Dim SlabBlinds As String
        Dim SlabBlindOption As String
        Dim SlabGrilleOption As Boolean
        Dim SlabVentOption As Boolean
        Dim SlabStyle As String
        Dim SlabGrilleColor As String
        Dim SlabCaming As String
        ' Kept as the text True or False because it is sent as an instruction value. CBool
        ' converts it back where the dentil prefinish is decided.
        Dim SO_EDIDentil As String
        Dim SlabPreFinishSame As String
        Dim SlabPreFinish As String
        Dim SO_PreFinishExtSlab As String
        Dim SO_PreFinishIntSlab As String
        Dim SlabMultiLock As String
        Dim DentilPreFinish As String
        ' Panel, Glass, Saddle or DentilShelf, taken from the component part's ID. It picks which
        ' of the four instruction branches runs for that part.
        Dim SO_SideLiteType As String
        Dim SlabCloserPrep As Boolean
        ' Slab position text such as Left Slab or Right Center Slab. It is the middle key of the
        ' handing attribute lookup.
        Dim EDIHideKey As String
        ' Handing letter returned by the attribute lookup. L and R combine with the swing
        ' direction; S always gives hanging type F.
        Dim SlabHanding As String
        Dim SlabCallHeightAnswer As Single
        Dim SlabHeightAnswer As Answer
        Dim SlabTemp As String

        'Escapes text pasted into the attribute queries
        Dim SqlText As Func(Of String, String) = Function(value As String) Replace(value, "'", "''")

        ' Every window is visited. Door units are found by exact part ID in each bill's own parts,
        ' and the four component kinds are found by substring in the bill's child bills.
        For Each w In Common.Windows
            For Each mlb In w.MultiLevelBOM
                For Each part In mlb.Parts
                    ' Equality is an ordinary case-sensitive string compare under the default
                    ' binary comparison, so only this exact ID gets the door-unit price and
                    ' instructions.
                    If part.ID = "DoorUnit-BradedorSupply" Then
                        ' Read again for each door-unit part, so every pricing lookup below uses
                        ' the book of the window's current quote.
                        PriceBook = w.LibraryObject.Quote.PriceBook.ToString

                        ' All later branches compare against the strings this helper returns, such
                        ' as L, AL, Inswing or Spring Hinges. A change in the answer values would
                        ' silently skip those branches and leave the defaults.
                        SashMaterial = GetQuestionCurrentBackEndValue(w, "Unit", "Sash Material", True)
                        PanelType = GetQuestionCurrentBackEndValue(w, "Unit", "Panel Type", True)
                        PanelGrain = GetQuestionCurrentBackEndValue(w, "Unit", "Panel Grain", True)
                        PanelWithGlass = GetQuestionCurrentBackEndValue(w, "Unit", "Panel with Glass", True)
                        DecorativeGlassDesign = GetQuestionCurrentBackEndValue(w, "Unit", "Decorative Glass Design", True)
                        PanelStyle = GetQuestionCurrentBackEndValue(w, "Unit", "Panel Style", True)
                        NominalSize = GetQuestionCurrentBackEndValue(w, "Unit", "Nominal Size", False)
                        Hinging = GetQuestionCurrentBackEndValue(w, "Unit", "Hinging", True)
                        Operation = GetQuestionCurrentBackEndValue(w, "Unit", "Operation", True)
                        DoorHardware = GetQuestionCurrentBackEndValue(w, "Hardware-Accessories", "Door Hardware", True)
                        Boring = GetQuestionCurrentBackEndValue(w, "Hardware-Accessories", "Boring", True)
                        DeadlockBore = GetQuestionCurrentBackEndValue(w, "Hardware-Accessories", "Deadlock Bore", True)
                        EdgeBore = GetQuestionCurrentBackEndValue(w, "Hardware-Accessories", "Edge Bore", True)
                        EdgeBoreSize = GetQuestionCurrentBackEndValue(w, "Hardware-Accessories", "Edge Bore Size", True)
                        StrikeType = GetQuestionCurrentBackEndValue(w, "Hardware-Accessories", "Strike Type", True)
                        HingeType = GetQuestionCurrentBackEndValue(w, "Hardware-Accessories", "Hinge Type", True)
                        HingeColor = GetQuestionCurrentBackEndValue(w, "Hardware-Accessories", "Hinge Color", True)
                        NumberOfSpringHinges = GetQuestionCurrentBackEndValue(w, "Hardware-Accessories", "Number of Spring Hinges", True)
                        ' Jamb depth, sill, sill color and casing answers are read from
                        ' w.ParentWrapping rather than from the window itself.
                        JambDepthAnswer = GetQuestionCurrentBackEndValue(w.ParentWrapping, "Casing-Jambs-Trim", "Jamb Depth", True)
                        DoorSill = GetQuestionCurrentBackEndValue(w.ParentWrapping, "Casing-Jambs-Trim", "Door Sill", True)
                        SillType = GetQuestionCurrentBackEndValue(w.ParentWrapping, "Casing-Jambs-Trim", "Door Sill Color", True)
                        ExtCasingAccessories = GetQuestionCurrentBackEndValue(w.ParentWrapping, "Casing-Jambs-Trim", "Exterior Casing/Accessories", True)
                        ' The Panel Cost answer is kept as the price base whenever the attribute
                        ' lookup below returns fewer than five fields.
                        PanelCost = GetQuestionCurrentBackEndValue(w, "Unit", "Panel Cost", False)

                        NominalSizeWithoutPanelCost = ""
                        CasingSize = ""
                        ' Both branches drop the last four characters. A nominal size containing
                        ' the four-character width 2-10 is one place longer, so the casing size is
                        ' read from index 5 instead of 4; a string shorter than these cuts makes
                        ' Substring throw.
                        If Not NominalSize.Contains("2-10") Then
                            NominalSizeWithoutPanelCost = NominalSize.Substring(0, NominalSize.Length - 4)
                            CasingSize = NominalSize.Substring(4, 3)
                        Else
                            NominalSizeWithoutPanelCost = NominalSize.Substring(0, NominalSize.Length - 4)
                            CasingSize = NominalSize.Substring(5, 3)
                        End If

                        ' Either the Call Width dimension or its current answer may be missing.
                        ' CallWidth then stays empty, which matches no case in the width table and
                        ' leaves UnitSize empty.
                        CallWidth = ""
                        If Not w.Dimensions.Item("Call Width") Is Nothing Then
                            If Not w.Dimensions.Item("Call Width").CurrentAnswer Is Nothing Then
                                CallWidth = w.Dimensions.Item("Call Width").CurrentAnswer.DisplayName
                            End If
                        End If

                        ' A missing dimension or answer leaves CallHeight empty, so neither the
                        ' custom search nor the standard height table sets Dim_WSC_Height.
                        CallHeight = ""
                        If Not w.Dimensions.Item("Call Height") Is Nothing Then
                            If Not w.Dimensions.Item("Call Height").CurrentAnswer Is Nothing Then
                                CallHeight = w.Dimensions.Item("Call Height").CurrentAnswer.DisplayName
                            End If
                        End If

                        CutDownHeight = 0
                        ' Computed for every door unit but only used when the call height is
                        ' Custom.
                        CutDownHeight = CustomValue("CalculateSashOSMHeight", w.ParentCommon, w)

                        ' Both the parent windowset and its layout question are checked before
                        ' reading, so a standalone window never throws here.
                        If Not w.ParentWindowset Is Nothing Then
                            If Not w.ParentWindowset.LayoutQuestions.Item("Number of Panels Wide") Is Nothing Then
                                PanelsWide = w.ParentWindowset.LayoutQuestions.Item("Number of Panels Wide").CurrentFloatValue
                            End If
                        End If

                        ' Cleared before each door-unit query, so the rows read below belong to
                        ' this part's lookup.
                        dt = Nothing
                        dr = Nothing

                        cmd = ""
                        LookupText = ""

                        ' Fixed EDI identity values for the door-unit order line. Only instance,
                        ' application and service address change, depending on which server the
                        ' user is on.
                        SO_PartNumber = "BDEX"
                        SO_RuleSet = "ExtDoor"
                        SO_Profile = "Default"
                        SO_NameSpace = "WSC"
                        BillToCustomerNumber = "9019318"
                        ShipTo = "001"
                        SO_Company = "1"
                        SO_Customer = "KK"
                        SO_ShirpToAddressID = "001"
                        SO_ErpID = "9019318"
                        SO_UOM = "EA"
                        SO_InstanceID = ""
                        SO_ApplicationID = ""
                        SO_ServiceUrl = ""
                        SO_OSWS = "True"

                        ' The development branch and the production branch each send a different
                        ' instance, application and service address. The choice is made per part,
                        ' from the window.
                        If CC_IsUserOnDevServer(w) Then
                            SO_InstanceID = "BuyDesign"
                            SO_ApplicationID = "Development"
                            SO_ServiceUrl = "http://configtest.example/ordersubmissionws/service.svc"
                        Else
                            SO_InstanceID = "MetaData"
                            SO_ApplicationID = "Sxe"
                            SO_ServiceUrl = "http://configservice.example/cpq_prd/ConfiguratorService/IntegrationService.svc"
                        End If

                        ' Fixed configuration defaults for this door. The answer-driven values
                        ' start empty, False or N here and are filled in by the branches below
                        ' when their answers match.
                        InstallType = "PH"
                        EDI_Slab_Front_ProdLine = "FA"
                        SO_ExtUnitType = "SE"
                        SO_Caming = "NOC"
                        ' The door unit sends Panel Style unchanged. Only the slab section
                        ' rewrites styles with suffixes or replacements.
                        SO_Style = PanelStyle
                        DoorSeries = ""
                        SO_GrilleColor = "W"
                        SO_BlindOption = "NA"
                        EDI_Blinds = False
                        SO_Texture = "SM"
                        SO_GlassCount = "False"
                        GlassOption = "NG"
                        LatchBore = False
                        ' N is the placeholder sent for the latch backset, deadbolt backset and
                        ' deadbolt diameter when no bore options are chosen.
                        IDB_BoringBackset = "N"
                        DeadBoltBore = False
                        DeadBoltBoreBackset = "N"
                        IDB_BoringDiameter = "N"
                        CloserPrep = False
                        ExtJambAdd = "PWBM"
                        ExtJambType = "PJB"
                        FireLabelJamb = "20"
                        FireLabel = "20"
                        SO_GrilleOption = "False"
                        HingeFinish = ""
                        IDB_BoringType = ""
                        SO_EDIHangingType = ""
                        SO_MultiLock = "False"
                        SO_PreFinishSame = "True"
                        SO_SlabPreFinish = "False"
                        JambDepth = ""
                        SillThreshold = ""
                        UnitSize = ""
                        Dim_WSC_Height = ""
                        CutDownWSC = False
                        CutDownValue = 0
                        JambPreFinish = False
                        JambReinforcePlate = False
                        Peep = False
                        SillSupport = False
                        TransomYN = False
                        ' Sent as a fixed weather strip sweep color for every door unit.
                        WeatherStripSweepColor = "Beige"

                        ' Call widths are feet-inches. Single widths convert directly, so 2-8
                        ' gives 32. Widths from 4-0 up are paired doors and give half the width,
                        ' so 5-4 (64 in) gives 32. A width not listed leaves UnitSize empty.
                        If CallWidth = "2-0" Then
                            UnitSize = "24"
                        ElseIf CallWidth = "2-4" Then
                            UnitSize = "28"
                        ElseIf CallWidth = "2-6" Then
                            UnitSize = "30"
                        ElseIf CallWidth = "2-8" Then
                            UnitSize = "32"
                        ElseIf CallWidth = "2-10" Then
                            UnitSize = "34"
                        ElseIf CallWidth = "3-0" Then
                            UnitSize = "36"
                        ElseIf CallWidth = "3-6" Then
                            UnitSize = "42"
                        ElseIf CallWidth = "1-0" Then
                            UnitSize = "12"
                        ElseIf CallWidth = "1-2" Then
                            UnitSize = "14"
                        ElseIf CallWidth = "4-0" Then
                            UnitSize = "24"
                        ElseIf CallWidth = "4-4" Then
                            UnitSize = "28"
                        ElseIf CallWidth = "5-0" Then
                            UnitSize = "30"
                        ElseIf CallWidth = "5-4" Then
                            UnitSize = "32"
                        ElseIf CallWidth = "5-8" Then
                            UnitSize = "34"
                        ElseIf CallWidth = "6-0" Then
                            UnitSize = "36"
                        ElseIf CallWidth = "7-0" Then
                            UnitSize = "42"
                        End If

                        ' For a Custom call height the unit is ordered at the nearest larger
                        ' standard height and flagged for cut-down, with the measured height sent
                        ' separately as CutDownValue.
                        If CallHeight = "Custom" Then
                            CutDownWSC = True
                            CutDownValue = CutDownHeight
                            ' Rounds the raw height to the nearest sixteenth of an inch. For
                            ' example, 79.53 divided by 0.0625 is 1272.48, which rounds to 1272
                            ' sixteenths, or 79.5. The previous line's unrounded value is
                            ' overwritten.
                            CutDownValue = SharedLibrary.MathHelpers.Round(CType(CutDownHeight, Double), 0.0625, GeneralMath.RoundDirection.Normal)
                            ' Sentinel larger than any real door height, so that the first visible
                            ' candidate above the window height is always accepted.
                            CallHeight_Answer = 999 'a huge unreal CallHeight

                            ' Scans every Call Height answer, not just the current one, to find
                            ' the smallest standard height that still exceeds the window.
                            For Each HeightAnswer In w.Dimensions.Item("Call Height").Answers
                                If HeightAnswer.Visible = True Then ' Per PTS 141 Trap invisible answers
                                    Temp = HeightAnswer.HelpDescription
                                    Temp = Replace(Temp, "BSH", "")
                                    Temp = Replace(Temp, Chr(34), "") 'removes quotes
                                    If Temp <> "" Then
                                        ' Strictly greater than w.Height and strictly smaller than
                                        ' the best so far. For example, with visible candidates
                                        ' parsing to 80, 84 and 96 and a window height of 82, 80
                                        ' is rejected, 84 is taken and 96 loses to 84.
                                        If CommonConstants.Frac2Num(Temp) > w.Height And CommonConstants.Frac2Num(Temp) < CallHeight_Answer Then
                                            CallHeight = HeightAnswer.DisplayName
                                            CallHeight_Answer = CommonConstants.Frac2Num(Temp)

                                            ' Set inside the loop each time a better candidate is
                                            ' taken. The value left at the end is the one set for
                                            ' the last candidate chosen, which is also the
                                            ' smallest.
                                            If CallHeight = "6-8" Then
                                                Dim_WSC_Height = "80"
                                            ElseIf CallHeight = "7-0" Then
                                                Dim_WSC_Height = "84"
                                            ElseIf CallHeight = "8-0" Then
                                                Dim_WSC_Height = "96"
                                            End If
                                        End If
                                    End If
                                End If
                            Next

                            ' CallHeight is put back to Custom so that the CutDownValue
                            ' instruction is still sent, and so that the standard table below does
                            ' not overwrite the height chosen in the loop.
                            CallHeight = "Custom"
                        End If

                        ' Standard call heights map straight to inches. Custom never matches here,
                        ' which preserves the height the search picked.
                        If CallHeight = "6-8" Then
                            Dim_WSC_Height = "80"
                        ElseIf CallHeight = "7-0" Then
                            Dim_WSC_Height = "84"
                        ElseIf CallHeight = "8-0" Then
                            Dim_WSC_Height = "96"
                        End If

                        ' The swing direction picks the IS or OS family and the side picks L or R.
                        ' Any Operation other than Inswing or Outswing leaves the hanging type
                        ' empty.
                        If Operation = "Inswing" Then
                            ' AL and AR describe a pair, so the side comes from the bill name:
                            ' Panel 1 hangs left and Panel 2 hangs right. Plain L or R ignore the
                            ' bill name.
                            If (Hinging = "L" Or (mlb.Name = "Panel 1" And (Hinging = "AL" Or Hinging = "AR"))) Then
                                SO_EDIHangingType = "HLIS"
                            ElseIf (Hinging = "R" Or (mlb.Name = "Panel 2" And (Hinging = "AL" Or Hinging = "AR"))) Then
                                SO_EDIHangingType = "HRIS"
                            End If
                        ElseIf Operation = "Outswing" Then
                            If (Hinging = "L" Or (mlb.Name = "Panel 1" And (Hinging = "AL" Or Hinging = "AR"))) Then
                                SO_EDIHangingType = "HLOS"
                            ElseIf (Hinging = "R" Or (mlb.Name = "Panel 2" And (Hinging = "AL" Or Hinging = "AR"))) Then
                                SO_EDIHangingType = "HROS"
                            End If
                        End If
                        ' Checked after the swing branches, so S always wins and gives F whatever
                        ' the operation.
                        If Hinging = "S" Then
                            SO_EDIHangingType = "F"
                        End If

                        ' The doubled quotes make the literal read 4" x 4" Ball Bearing. Spring
                        ' hinges encode their count in the code, and any other count or hinge type
                        ' leaves it empty.
                        If HingeType = "4"" x 4"" Ball Bearing" Then
                            IDB_BoringType = "BAL"
                        ElseIf HingeType = "Spring Hinges" And NumberOfSpringHinges = "1" Then
                            IDB_BoringType = "SP1"
                        ElseIf HingeType = "Spring Hinges" And NumberOfSpringHinges = "2" Then
                            IDB_BoringType = "SP2"
                        ElseIf HingeType = "Spring Hinges" And NumberOfSpringHinges = "3" Then
                            IDB_BoringType = "SP3"
                        End If

                        ' Runs after the hinge-type choice, so every outswing unit sends NRP as
                        ' its hinge type regardless of the hinge answer.
                        If Operation = "Outswing" Then
                            IDB_BoringType = "NRP"
                        End If

                        ' Two-letter finish codes taken from the hinge color. Any color not listed
                        ' sends an empty HingeFinish.
                        If HingeColor = "Antique Brass" Then
                            HingeFinish = "AB"
                        ElseIf HingeColor = "Bright Brass" Then
                            HingeFinish = "BB"
                        ElseIf HingeColor = "Antique Nickel" Then
                            HingeFinish = "AN"
                        ElseIf HingeColor = "Bright Chrome" Then
                            HingeFinish = "BC"
                        ElseIf HingeColor = "Colonial Bronze" Then
                            HingeFinish = "CB"
                        ElseIf HingeColor = "Dull Chrome" Then
                            HingeFinish = "DC"
                        ElseIf HingeColor = "Satin Brass" Then
                            HingeFinish = "SB"
                        ElseIf HingeColor = "Satin Nickel" Then
                            HingeFinish = "SN"
                        End If

                        ' Relies on Option Strict Off. The first character converts to a number
                        ' and is multiplied by 100, so 4 becomes the text 400; the + below then
                        ' adds numerically. The answer must start with a digit or the conversion
                        ' throws.
                        JambDepth = LTrim(Left(JambDepthAnswer, 1)) * 100

                        ' Longer fractions are tested first because 11/16 contains 1/16, 13/16
                        ' contains 3/16 and 15/16 contains 5/16. Reordering would turn 4-11/16
                        ' into 401 instead of 411. A whole-inch answer adds nothing.
                        If JambDepthAnswer.Contains("11/16") Then
                            JambDepth = JambDepth + 11
                        ElseIf JambDepthAnswer.Contains("13/16") Then
                            JambDepth = JambDepth + 13
                        ElseIf JambDepthAnswer.Contains("15/16") Then
                            JambDepth = JambDepth + 15
                        ElseIf JambDepthAnswer.Contains("1/16") Then
                            JambDepth = JambDepth + 1
                        ElseIf JambDepthAnswer.Contains("1/8") Then
                            JambDepth = JambDepth + 2
                        ElseIf JambDepthAnswer.Contains("3/16") Then
                            JambDepth = JambDepth + 3
                        ElseIf JambDepthAnswer.Contains("1/4") Then
                            JambDepth = JambDepth + 4
                        ElseIf JambDepthAnswer.Contains("5/16") Then
                            JambDepth = JambDepth + 5
                        ElseIf JambDepthAnswer.Contains("3/8") Then
                            JambDepth = JambDepth + 6
                        ElseIf JambDepthAnswer.Contains("7/16") Then
                            JambDepth = JambDepth + 7
                        ElseIf JambDepthAnswer.Contains("1/2") Then
                            JambDepth = JambDepth + 8
                        ElseIf JambDepthAnswer.Contains("9/16") Then
                            JambDepth = JambDepth + 9
                        ElseIf JambDepthAnswer.Contains("5/8") Then
                            JambDepth = JambDepth + 10
                        ElseIf JambDepthAnswer.Contains("3/4") Then
                            JambDepth = JambDepth + 12
                        ElseIf JambDepthAnswer.Contains("7/8") Then
                            JambDepth = JambDepth + 14
                        End If

                        ' Inswing units accept Adjustable or ADA sills and outswing units accept
                        ' Bumper or ADA sills. The BZ suffix marks dark bronze, and any other
                        ' combination leaves the code empty.
                        If Operation = "Inswing" Then
                            If DoorSill.Contains("Adjustable") And SillType = "Dark Bronze Anodized" Then
                                SillThreshold = "ADJISBZ"
                            ElseIf DoorSill.Contains("Adjustable") And SillType = "Clear Anodized" Then
                                SillThreshold = "ADJIS"
                            ElseIf DoorSill.Contains("ADA") And SillType = "Dark Bronze Anodized" Then
                                SillThreshold = "ADAISBZ"
                            ElseIf DoorSill.Contains("ADA") And SillType = "Clear Anodized" Then
                                SillThreshold = "ADAIS"
                            End If
                        ElseIf Operation = "Outswing" Then
                            If DoorSill.Contains("Bumper") And SillType = "Dark Bronze Anodized" Then
                                SillThreshold = "BOSBZ"
                            ElseIf DoorSill.Contains("Bumper") And SillType = "Clear Anodized" Then
                                SillThreshold = "BOS"
                            ElseIf DoorSill.Contains("ADA") And SillType = "Dark Bronze Anodized" Then
                                SillThreshold = "ADAOSBZ"
                            ElseIf DoorSill.Contains("ADA") And SillType = "Clear Anodized" Then
                                SillThreshold = "ADAOS"
                            End If
                        End If

                        ' Bore codes are filled only for the display-bore-options hardware. Every
                        ' other hardware choice keeps LatchBore False and the N placeholders.
                        If DoorHardware = "No Lock - Display Bore Options" Then
                            LatchBore = True

                            ' The 2-3/8 backset sends 1 and 2-3/4 sends 2. When a deadlock bore is
                            ' also chosen, the deadbolt uses the same backset code.
                            If Boring.Contains("2-3/8") Then
                                IDB_BoringBackset = "1"

                                If DeadlockBore <> "No Deadlock Bore" Then
                                    DeadBoltBoreBackset = "1"
                                    DeadBoltBore = True
                                End If

                            ElseIf Boring.Contains("2-3/4") Then
                                IDB_BoringBackset = "2"

                                If DeadlockBore <> "No Deadlock Bore" Then
                                    DeadBoltBoreBackset = "2"
                                    DeadBoltBore = True
                                End If
                            End If

                            ' Deadlock bore diameter codes 1DB, 2DB and 3DB. A diameter not listed
                            ' keeps the N placeholder.
                            If DeadlockBore.Contains("1-1/2") Then
                                IDB_BoringDiameter = "1DB"
                            ElseIf DeadlockBore.Contains("1-5/8") Then
                                IDB_BoringDiameter = "2DB"
                            ElseIf DeadlockBore.Contains("2-1/8") Then
                                IDB_BoringDiameter = "3DB"
                            End If
                        End If

                        ''''''''''''''''''''''''''''''''''''''''''''''''
                        ''' get price section
                        '''

                        cmd = "SELECT Attr3 FROM Attributes WHERE "
                        ' Each answer is matched as a substring of a ::-joined column: Attr1 holds
                        ' material::grain, Attr2 type::size, and Attr3 glass::design followed by
                        ' casing after a later ::. AttrValue must contain the panel style followed
                        ' by ::.
                        cmd = cmd & "Attr1 like '%" & SqlText(SashMaterial) & "::" & SqlText(PanelGrain) & "%'"
                        cmd = cmd & " AND Attr2 like '%" & SqlText(PanelType) & "::" & SqlText(NominalSizeWithoutPanelCost) & "%'"
                        cmd = cmd & " AND Attr3 like '%" & SqlText(PanelWithGlass) & "::" & SqlText(DecorativeGlassDesign) & "%::" & SqlText(CasingSize) & "%'"
                        cmd = cmd & " AND AttrValue like '%" & SqlText(PanelStyle) & "::%'"
                        cmd = cmd & " AND GroupID = 359"
                        FillAttributeDataset(cmd, dt)
                        ' When several rows match, the last one read wins. No rows leave
                        ' LookupText empty.
                        For Each dr In dt.Rows
                            LookupText = dr.Item("Attr3").ToString
                        Next

                        ' The fifth ::-separated field (index 4) is the cost. An empty lookup
                        ' splits to a single element, so the Panel Cost answer read earlier stays
                        ' the base.
                        Splitvalue = Split(LookupText, "::")
                        If UBound(Splitvalue) >= 4 Then
                            PanelCost = Splitvalue(4)
                        End If

                        ' Frac2Num turns the cost text into a number so the add-ons below can be
                        ' summed onto it.
                        UnitCost = CommonConstants.Frac2Num(PanelCost)

                        JambCost = 0
                        ' Jamb depth code 409 adds no jamb cost. Every other depth adds the
                        ' inswing or outswing jamb price, and an unknown operation adds nothing.
                        If JambDepth <> "409" Then
                            If Operation = "Inswing" Then
                                JambCost = w.LookupPricingAttr("Steel Inswing JB", "637", "-", "-", PriceBook)
                            ElseIf Operation = "Outswing" Then
                                JambCost = w.LookupPricingAttr("Steel Outswing JB", "637", "-", "-", PriceBook)
                            End If
                        End If

                        Threshold = 0
                        ' A threshold price is added only when the exterior casing answer is No
                        ' Casing.
                        If ExtCasingAccessories = "No Casing" Then
                            Threshold = w.LookupPricingAttr("Steel BM", "637", "-", "-", PriceBook)
                        End If

                        HingeCost = 0
                        ' One spring hinge price is looked up and then multiplied by the count
                        ' carried in IDB_BoringType. For example, 12.50 with SP3 gives 37.50; SP1
                        ' or any other code keeps the single price.
                        If HingeType = "Spring Hinges" Then
                            HingeCost = w.LookupPricingAttr("Steel Spring Hinge", "637", "-", "-", PriceBook)
                            If IDB_BoringType = "SP1" Then
                                HingeCost = HingeCost
                            ElseIf IDB_BoringType = "SP2" Then
                                HingeCost = (HingeCost * 2)
                            ElseIf IDB_BoringType = "SP3" Then
                                HingeCost = (HingeCost * 3)
                            End If
                        End If

                        DeadboltCost = 0
                        ' Keyed only on the Deadlock Bore answer, independent of the Door Hardware
                        ' choice that controls the bore codes above.
                        If DeadlockBore <> "No Deadlock Bore" Then
                            DeadboltCost = w.LookupPricingAttr("Steel Deadlock", "637", "-", "-", PriceBook)
                        End If

                        StrikePlateCost = 0
                        ' Added to every door unit regardless of answers.
                        StrikePlateCost = w.LookupPricingAttr("Fire Label", "637", "-", "-", PriceBook)

                        'steel sill price based on Threshold value
                        SillCost = 0
                        ' Only these six sill codes carry a price. ADJIS, BOS or an empty code add
                        ' nothing.
                        If SillThreshold = "ADJISBZ" Or SillThreshold = "BOSBZ" Then
                            SillCost = w.LookupPricingAttr("Steel Sill", "637", "-", "-", PriceBook)
                        ElseIf SillThreshold = "ADAIS" Or SillThreshold = "ADAOS" Then
                            SillCost = w.LookupPricingAttr("Steel Handicap Clear Sill", "637", "-", "-", PriceBook)
                        ElseIf SillThreshold = "ADAISBZ" Or SillThreshold = "ADAOSBZ" Then
                            SillCost = w.LookupPricingAttr("Steel Handicap Bronze Sill", "637", "-", "-", PriceBook)
                        End If

                        ' For example, a panel cost of 350 with a jamb of 40, no threshold, two
                        ' spring hinges at 12.50, no deadbolt, a strike plate of 8 and a sill of
                        ' 30 gives 453.
                        UnitCost = UnitCost + JambCost + Threshold + HingeCost + DeadboltCost + StrikePlateCost + SillCost
                        ' Formatted to two decimals, so 453 becomes 453.00. The same text is sent
                        ' as price, cost and EDI price.
                        PanelCost = FormatNumber(UnitCost, 2)

                        AddNewPartInstruction(part, "Price", PanelCost)
                        AddNewPartInstruction(part, "Cost", PanelCost)
                        AddNewPartInstruction(part, "EDI-C Price", PanelCost)

                        ' EDI-H values go to the order header, EDI-L values to the order line and
                        ' EDI-C values to the configuration. The prefix is the only thing that
                        ' separates them.
                        AddNewPartInstruction(part, "EDI-H ErpId", SO_ErpID)
                        AddNewPartInstruction(part, "EDI-H ShipToAddressID", ShipTo)

                        AddNewPartInstruction(part, "EDI-L PartNumber", SO_PartNumber)
                        AddNewPartInstruction(part, "EDI-L InstanceId", SO_InstanceID)
                        AddNewPartInstruction(part, "EDI-L ApplicationId", SO_ApplicationID)
                        AddNewPartInstruction(part, "EDI-L ServiceUrl", SO_ServiceUrl)
                        AddNewPartInstruction(part, "EDI-L UOM", SO_UOM)

                        AddNewPartInstruction(part, "EDI-C Ruleset", SO_RuleSet)
                        AddNewPartInstruction(part, "EDI-C Profile", SO_Profile)
                        AddNewPartInstruction(part, "EDI-C Namespace", SO_NameSpace)

                        AddNewPartInstruction(part, "EDI-C BillTo", BillToCustomerNumber)
                        AddNewPartInstruction(part, "EDI-C Company", SO_Company)
                        AddNewPartInstruction(part, "EDI-C Customer", SO_Customer)
                        AddNewPartInstruction(part, "EDI-C ShipTo", SO_ShirpToAddressID)
                        AddNewPartInstruction(part, "EDI-C InstallType", InstallType)
                        AddNewPartInstruction(part, "EDI-C ExtUnitType", SO_ExtUnitType)
                        AddNewPartInstruction(part, "EDI-C ConfigType", EDI_Slab_Front_ProdLine)
                        AddNewPartInstruction(part, "EDI-C OSWS", SO_OSWS)
                        AddNewPartInstruction(part, "EDI-C Glass", SO_GlassCount)
                        AddNewPartInstruction(part, "EDI-C Texture", SO_Texture)
                        AddNewPartInstruction(part, "EDI-C BlindOption", SO_BlindOption)
                        ' Boolean values such as EDI_Blinds and LatchBore are passed as Booleans,
                        ' not text, to the same instruction helper.
                        AddNewPartInstruction(part, "EDI-C Blinds", EDI_Blinds)
                        AddNewPartInstruction(part, "EDI-C Caming", SO_Caming)
                        AddNewPartInstruction(part, "EDI-C DoorSeries", DoorSeries)
                        AddNewPartInstruction(part, "EDI-C GlassOption", GlassOption)
                        AddNewPartInstruction(part, "EDI-C GrilleColor", SO_GrilleColor)
                        AddNewPartInstruction(part, "EDI-C GrilleOption", SO_GrilleOption)
                        ' Height and width are sent in inches from Dim_WSC_Height and UnitSize.
                        ' Either may be empty when its call size matched no known value.
                        AddNewPartInstruction(part, "EDI-C Height", Dim_WSC_Height)
                        AddNewPartInstruction(part, "EDI-C Hinging", SO_EDIHangingType)
                        AddNewPartInstruction(part, "EDI-C MultiLock", SO_MultiLock)
                        AddNewPartInstruction(part, "EDI-C PreFinishSame", SO_PreFinishSame)
                        AddNewPartInstruction(part, "EDI-C SlabPreFinish", SO_SlabPreFinish)
                        AddNewPartInstruction(part, "EDI-C Style", SO_Style)
                        AddNewPartInstruction(part, "EDI-C Width", UnitSize)
                        AddNewPartInstruction(part, "EDI-C FireLabel", FireLabel)
                        AddNewPartInstruction(part, "EDI-C FireLabelJamb", FireLabelJamb)
                        AddNewPartInstruction(part, "EDI-C HingeFinish", HingeFinish)
                        ' The hinge type instruction carries the boring type code (BAL, SP1 to SP3
                        ' or NRP), not the hinge answer text.
                        AddNewPartInstruction(part, "EDI-C HingeType", IDB_BoringType)
                        AddNewPartInstruction(part, "EDI-C JambDepth", JambDepth)
                        AddNewPartInstruction(part, "EDI-C SillType", SillThreshold)
                        AddNewPartInstruction(part, "EDI-C LatchBore", LatchBore)
                        AddNewPartInstruction(part, "EDI-C LatchBoreBackset", IDB_BoringBackset)
                        AddNewPartInstruction(part, "EDI-C DeadBoltBore", DeadBoltBore)
                        AddNewPartInstruction(part, "EDI-C DeadBoltBoreBackset", DeadBoltBoreBackset)
                        AddNewPartInstruction(part, "EDI-C DeadBoltBoreDia", IDB_BoringDiameter)
                        AddNewPartInstruction(part, "EDI-C CloserPrep", CloserPrep)
                        AddNewPartInstruction(part, "EDI-C CutDown", CutDownWSC)
                        AddNewPartInstruction(part, "EDI-C ExtJambAdditions", ExtJambAdd)
                        AddNewPartInstruction(part, "EDI-C ExtJambTypes", ExtJambType)
                        AddNewPartInstruction(part, "EDI-C JambPreFinish", JambPreFinish)
                        AddNewPartInstruction(part, "EDI-C JambReinfocePlate", JambReinforcePlate)
                        AddNewPartInstruction(part, "EDI-C Peep", Peep)
                        AddNewPartInstruction(part, "EDI-C SillSupport", SillSupport)
                        AddNewPartInstruction(part, "EDI-C TransomYN", TransomYN)
                        AddNewPartInstruction(part, "EDI-C WeatherStripSweepColor", WeatherStripSweepColor)
                        ' The measured, rounded cut-down height is sent only for Custom call
                        ' heights. CutDown itself is always sent.
                        If CallHeight = "Custom" Then
                            AddNewPartInstruction(part, "EDI-C CutDownValue", CutDownValue)
                        End If
                        ' The special-order helpers run after every EDI instruction has been added
                        ' to the part. Parts that are not special orders receive only the
                        ' instructions above.
                        If part.SpecialOrder = True Then
                            AddBradedorSupplyInstructionsFromEDIInfo(w, part)
                            ' Calls the purchase-description routine by class and method name,
                            ' passing Common, the window, the bill and the part in that order as
                            ' an object array.
                            LibraryObject.RunPKLibraryClassFunction(1029, "BillOfMaterials_Routings_AssemblyInstructions", "AddPurchaseDescriptionInstructionFromDataTableToSpecialOrderPart", New Object() {Common, w, mlb, part})
                        End If
                    End If
                Next

                ' Reset for each bill before its child bills are scanned, so position numbering
                ' for Loose Component Parts restarts per bill.
                DoorItemCount = 0

                ' Runs for every bill, whether or not its own parts included a door unit, and
                ' enumerates the bill's child bills.
                For Each PanelBom In mlb

                    'Accomodate renamed Loose Glass and Loose Parts Bills of Material
                    If PanelBom.Name.StartsWith("Panel") Or PanelBom.Name = "Loose Glass" Or PanelBom.Name = "Loose Component Parts" Then
                        For Each PanelPart In PanelBom.Parts
                            ' Substring matches, unlike the exact door-unit ID test, so any ID
                            ' containing one of these four markers qualifies.
                            If PanelPart.ID.Contains("DoorPanel-BradedorSupply") Or PanelPart.ID.Contains("DoorGlass-BradedorSupply") Or PanelPart.ID.Contains("DoorSaddle-BradedorSupply") Or PanelPart.ID.Contains("DentilShelf-BradedorSupply") Then
                                'Add instructions to Slab, Pane, Saddle and Dentil Shelf
                                DoorItemCount = DoorItemCount + 1

                                ' Every answer is read again for each component part, so each
                                ' part's instructions reflect the window's answers at that moment.
                                SlabPriceBook = w.LibraryObject.Quote.PriceBook.ToString

                                SlabSashMaterial = GetQuestionCurrentBackEndValue(w, "Unit", "Sash Material", True)
                                SlabPanelType = GetQuestionCurrentBackEndValue(w, "Unit", "Panel Type", True)
                                SlabPanelGrain = GetQuestionCurrentBackEndValue(w, "Unit", "Panel Grain", True)
                                SlabPanelWithGlass = GetQuestionCurrentBackEndValue(w, "Unit", "Panel with Glass", True)
                                SlabDecorativeGlassDesign = GetQuestionCurrentBackEndValue(w, "Unit", "Decorative Glass Design", True)
                                SlabPanelStyle = GetQuestionCurrentBackEndValue(w, "Unit", "Panel Style", True)

                                ' Custom Style String
                                CustomPanelStyle = ""

                                ' Custom Panel Style text is read only if the Unit group has
                                ' visible questions and that question is itself visible. Otherwise
                                ' it stays empty and is sent only for custom styles.
                                UnitGroup = w.QuestionGroups.Item("Unit")
                                If Not UnitGroup Is Nothing Then
                                    If UnitGroup.HasVisibleQuestions Then
                                        CustomStyleQuestion = UnitGroup.Questions.Item("Custom Panel Style")
                                        If Not CustomStyleQuestion Is Nothing Then
                                            If CustomStyleQuestion.Visible Then
                                                CustomPanelStyle = CustomStyleQuestion.CurrentStringValue
                                            End If
                                        End If
                                    End If
                                End If

                                SlabUnitType = GetQuestionCurrentBackEndValue(w, "Unit", "Unit Type", True)
                                CamingColor = GetQuestionCurrentBackEndValue(w, "Glass", "Caming Color", True)
                                GlassSize = GetQuestionCurrentBackEndValue(w, "Glass", "Glass Size", True)
                                SlabHinging = GetQuestionCurrentBackEndValue(w, "Unit", "Hinging", True)
                                SlabOperation = GetQuestionCurrentBackEndValue(w, "Unit", "Operation", True)
                                DentilShelfOnExterior = GetQuestionCurrentBackEndValue(w, "Hardware-Accessories", "Dentil Shelf", True)
                                SO_LockType = GetQuestionCurrentBackEndValue(w, "Hardware-Accessories", "Door Hardware", True)
                                SashExt = GetQuestionCurrentBackEndValue(w, "Species-Finish-Color", "Exterior Sash Finish", True)
                                SashInt = GetQuestionCurrentBackEndValue(w, "Species-Finish-Color", "Interior Sash Finish", True)
                                ExtColor = GetQuestionCurrentBackEndValue(w, "Species-Finish-Color", "Exterior Sash Color", True)
                                IntColor = GetQuestionCurrentBackEndValue(w, "Species-Finish-Color", "Interior Sash Color", True)
                                SlabNominalSize = GetQuestionCurrentBackEndValue(w, "Unit", "Nominal Size", False)
                                SlabPanelCost = GetQuestionCurrentBackEndValue(w, "Unit", "Panel Cost", False)
                                SlabNominalSizeWithoutPanelCost = ""
                                SlabCasingSize = ""

                                ' Cut-down kind flags and saddle creation come from custom checks
                                ' on the window. The flags choose the cut-down price and
                                ' EDI_Saddle decides the saddle stain deduction.
                                KDoor1CutDown = CC_NewKDoor1CutDown(w)
                                KDoor2CutDown = CC_NewKDoor2CutDown(w)
                                EDI_Saddle = CC_CreateDoorSaddle_BradedorSupply(w)

                                ' Same parse as the door unit. For double widths the width table
                                ' below replaces the size with the single-slab size before the
                                ' price queries run.
                                If Not SlabNominalSize.Contains("2-10") Then
                                    SlabNominalSizeWithoutPanelCost = SlabNominalSize.Substring(0, SlabNominalSize.Length - 4)
                                    SlabCasingSize = SlabNominalSize.Substring(4, 3)
                                Else
                                    SlabNominalSizeWithoutPanelCost = SlabNominalSize.Substring(0, SlabNominalSize.Length - 4)
                                    SlabCasingSize = SlabNominalSize.Substring(5, 3)
                                End If

                                SlabCallWidth = ""
                                If Not w.Dimensions.Item("Call Width") Is Nothing Then
                                    If Not w.Dimensions.Item("Call Width").CurrentAnswer Is Nothing Then
                                        SlabCallWidth = w.Dimensions.Item("Call Width").CurrentAnswer.DisplayName
                                    End If
                                End If

                                SlabCallHeight = ""
                                If Not w.Dimensions.Item("Call Height") Is Nothing Then
                                    If Not w.Dimensions.Item("Call Height").CurrentAnswer Is Nothing Then
                                        SlabCallHeight = w.Dimensions.Item("Call Height").CurrentAnswer.DisplayName
                                    End If
                                End If

                                SlabCutDownHeight = 0
                                SlabCutDownHeight = CustomValue("CalculateSashOSMHeight", w.ParentCommon, w)

                                ' Reset for each part. A window without a windowset therefore
                                ' matches no Case below and keeps the default Slab key.
                                SlabPanelsWide = 0

                                If Not w.ParentWindowset Is Nothing Then
                                    If Not w.ParentWindowset.LayoutQuestions.Item("Number of Panels Wide") Is Nothing Then
                                        SlabPanelsWide = w.ParentWindowset.LayoutQuestions.Item("Number of Panels Wide").CurrentFloatValue
                                    End If
                                End If

                                ' Cleared for each part so that the price query's rows belong only
                                ' to this component.
                                SlabTable = Nothing
                                SlabRow = Nothing
                                SlabLookupText = ""

                                ' Fixed EDI identity for component lines. Install and config types
                                ' are sent empty, and the development service address differs from
                                ' the door unit's.
                                SlabPartNumber = "BDDC"
                                SlabRuleSet = "DoorComponents"
                                SlabProfile = "Default"
                                SlabNameSpace = "WSC"
                                SlabBillTo = "9019318"
                                SlabShipToAddressID = "001"
                                SlabCompany = "1"
                                SlabShipTo = "001"
                                SlabExtUnitType = "SE"
                                SlabErpID = "9019318"
                                SlabUOM = "EA"
                                SlabInstallType = ""
                                SlabConfigType = ""
                                SlabInstanceID = ""
                                SlabApplicationID = ""
                                SlabServiceUrl = ""
                                SlabOSWS = "True"
                                SlabCutDown = False
                                SlabCutDownValue = 0

                                If CC_IsUserOnDevServer(w) Then
                                    SlabInstanceID = "BuyDesign"
                                    SlabApplicationID = "Development"
                                    SlabServiceUrl = "http://configdev.example/BuyDesign/ConfiguratorService/IntegrationService.svc"
                                Else
                                    SlabInstanceID = "MetaData"
                                    SlabApplicationID = "Sxe"
                                    SlabServiceUrl = "http://configservice.example/cpq_prd/ConfiguratorService/IntegrationService.svc"
                                End If

                                ' Defaults for every component. The texture, glass and style
                                ' branches below overwrite only the values their panel type and
                                ' glass choice need.
                                SO_ExtUnitLine = ""
                                SlabWidth = ""
                                WSC_Height = ""
                                SlabHangingType = ""
                                SlabTexture = ""
                                SlabTFGrain = ""
                                SlabGlass = ""
                                SlabGlassOption = ""
                                SlabDoorSeries = ""
                                SlabBlinds = "False"
                                SlabBlindOption = "NA"
                                SlabGrilleOption = False
                                SlabVentOption = False
                                SlabStyle = SlabPanelStyle
                                SlabGrilleColor = "W"
                                SlabCaming = ""
                                SO_EDIDentil = "False"
                                SlabPreFinishSame = "True"
                                SlabPreFinish = "False"
                                SO_PreFinishExtSlab = "UF"
                                SO_PreFinishIntSlab = "UF"
                                SlabMultiLock = "False"
                                DentilPreFinish = "UF"
                                SO_SideLiteType = ""
                                SlabCloserPrep = False

                                ' Always true here because the enclosing test already required one
                                ' of these IDs. It sets the component kind and runs every code
                                ' branch for the part.
                                If (PanelPart.ID.Contains("DoorPanel-BradedorSupply")) Or (PanelPart.ID.Contains("DoorGlass-BradedorSupply")) Or (PanelPart.ID.Contains("DoorSaddle-BradedorSupply")) Or (PanelPart.ID.Contains("DentilShelf-BradedorSupply")) Then

                                    If (PanelPart.ID.Contains("DoorPanel-BradedorSupply")) Then
                                        SO_SideLiteType = "Panel"
                                    ElseIf (PanelPart.ID.Contains("DoorGlass-BradedorSupply")) Then
                                        SO_SideLiteType = "Glass"
                                    ElseIf (PanelPart.ID.Contains("DoorSaddle-BradedorSupply")) Then
                                        SO_SideLiteType = "Saddle"
                                    ElseIf (PanelPart.ID.Contains("DentilShelf-BradedorSupply")) Then
                                        SO_SideLiteType = "DentilShelf"
                                    End If

                                    ' Standard smooth panels use texture SF and take their glass
                                    ' codes from the Panel with Glass answer and the Glass Size
                                    ' prefix.
                                    If SlabPanelType = "Standard" And SlabPanelGrain = "Smooth" Then
                                        SlabTexture = "SF"

                                        If SlabPanelWithGlass = "No Glass" Then
                                            SlabGlass = "False"
                                            SlabStyle = SlabPanelStyle
                                        ElseIf SlabPanelWithGlass = "Non-Decorative" Then
                                            SlabGlass = "True"
                                            SlabBlinds = "False"
                                            SlabVentOption = False
                                            SlabGrilleOption = False
                                            SlabGlassOption = "CL"
                                            SlabStyle = SlabPanelStyle
                                        ElseIf SlabPanelWithGlass = "Glass With Blinds" And (GlassSize.StartsWith("Clear Glass White Blinds")) Then
                                            SlabGlass = "True"
                                            SlabGlassOption = "CL"
                                            SlabBlinds = "True"
                                            SlabBlindOption = "DB"
                                            SlabGrilleOption = False
                                            SlabStyle = SlabPanelStyle & "WH"
                                        ElseIf SlabPanelWithGlass = "Glass With Blinds" And (GlassSize.StartsWith("Clear Glass Tan Blinds")) Then
                                            SlabGlass = "True"
                                            SlabGlassOption = "CL"
                                            SlabBlinds = "True"
                                            SlabBlindOption = "DB"
                                            SlabGrilleOption = False
                                            SlabStyle = SlabPanelStyle & "SA"
                                        ElseIf SlabPanelWithGlass = "Glass With Blinds" And (GlassSize.StartsWith("Low-E Glass White Blinds")) Then
                                            SlabGlass = "True"
                                            SlabGlassOption = "LE"
                                            SlabBlinds = "True"
                                            SlabBlindOption = "DB"
                                            SlabGrilleOption = False
                                            SlabStyle = SlabPanelStyle & "WH"
                                        ElseIf SlabPanelWithGlass = "Glass With Blinds" And (GlassSize.StartsWith("Low-E Glass Tan Blinds")) Then
                                            SlabGlass = "True"
                                            SlabGlassOption = "LE"
                                            SlabBlinds = "True"
                                            SlabBlindOption = "DB"
                                            SlabGrilleOption = False
                                            SlabStyle = SlabPanelStyle & "SA"
                                        ElseIf SlabPanelWithGlass = "Glass With Blinds" And (GlassSize.StartsWith("Triple Glazed Low-E")) Then
                                            SlabGlass = "True"
                                            SlabGlassOption = "LE"
                                            SlabBlinds = "True"
                                            SlabBlindOption = "DB"
                                            SlabGrilleOption = True
                                            SlabStyle = SlabPanelStyle
                                        ElseIf SlabPanelWithGlass = "Venting Glass" And (GlassSize.StartsWith("Venting Clear")) And (Not SlabPanelStyle.Contains("12L")) Then
                                            SlabGlass = "True"
                                            SlabGlassOption = "CL"
                                            SlabBlinds = "False"
                                            SlabVentOption = True
                                            SlabGrilleOption = False
                                            SlabStyle = SlabPanelStyle
                                        ElseIf SlabPanelWithGlass = "Venting Glass" And (GlassSize.StartsWith("Venting Low-E")) And (Not SlabPanelStyle.Contains("12L")) Then
                                            SlabGlass = "True"
                                            SlabGlassOption = "LE"
                                            SlabBlinds = "False"
                                            SlabVentOption = True
                                            SlabGrilleOption = False
                                            SlabStyle = SlabPanelStyle
                                        ElseIf SlabPanelWithGlass = "Venting Glass" And (GlassSize.StartsWith("Venting Rain")) And (Not SlabPanelStyle.Contains("12L")) Then
                                            SlabGlass = "True"
                                            SlabGlassOption = "RA"
                                            SlabBlinds = "False"
                                            SlabVentOption = True
                                            SlabGrilleOption = False
                                            SlabStyle = SlabPanelStyle
                                        ElseIf SlabPanelWithGlass = "Venting Glass" And (GlassSize.StartsWith("Venting Clear")) And (SlabPanelStyle.Contains("12L")) Then
                                            SlabGlass = "True"
                                            SlabGlassOption = "CL"
                                            SlabBlinds = "False"
                                            SlabVentOption = True
                                            SlabGrilleOption = True
                                            SlabStyle = SlabPanelStyle
                                            SlabGrilleColor = "W"
                                        ElseIf SlabPanelWithGlass = "Venting Glass" And (GlassSize.StartsWith("Venting Low-E")) And (SlabPanelStyle.Contains("12L")) Then
                                            SlabGlass = "True"
                                            SlabGlassOption = "LE"
                                            SlabBlinds = "False"
                                            SlabVentOption = True
                                            SlabGrilleOption = True
                                            SlabStyle = SlabPanelStyle
                                            SlabGrilleColor = "W"
                                        ElseIf SlabPanelWithGlass = "Venting Glass" And (GlassSize.StartsWith("Venting Rain")) And (SlabPanelStyle.Contains("12L")) Then
                                            SlabGlass = "True"
                                            SlabGlassOption = "RA"
                                            SlabVentOption = True
                                            SlabGrilleOption = True
                                            SlabStyle = SlabPanelStyle
                                            SlabGrilleColor = "W"
                                        ElseIf SlabPanelWithGlass = "Decorative" Then
                                            SlabGlass = "True"
                                            SlabGlassOption = "DEC"
                                            If SlabDecorativeGlassDesign = "Capella" Then
                                                SlabDoorSeries = "CAPE"
                                                SlabCaming = "P"
                                            ElseIf SlabDecorativeGlassDesign = "Catalina" Then
                                                SlabDoorSeries = "CATA"
                                                SlabCaming = "W"
                                            ElseIf SlabDecorativeGlassDesign = "Harrison" Then
                                                SlabDoorSeries = "HARS"
                                                If CamingColor = "Brass" Then
                                                    SlabCaming = "B"
                                                ElseIf CamingColor = "Nickel" Then
                                                    SlabCaming = "N"
                                                ElseIf CamingColor = "Patina" Then
                                                    SlabCaming = "P"
                                                End If
                                            ElseIf SlabDecorativeGlassDesign = "Heartland" Then
                                                SlabDoorSeries = "HRTP"
                                                SlabCaming = "P"
                                            ElseIf SlabDecorativeGlassDesign = "Martiel" Then
                                                SlabDoorSeries = "MARP"
                                                SlabCaming = "P"
                                            ElseIf SlabDecorativeGlassDesign = "Monterey" Then
                                                SlabDoorSeries = "MONT"
                                                If CamingColor = "Patina" Then
                                                    SlabCaming = "P"
                                                ElseIf CamingColor = "Satin Nickel" Then
                                                    SlabCaming = "S"
                                                End If
                                            ElseIf SlabDecorativeGlassDesign = "Oxford" Then
                                                SlabDoorSeries = "OXFD"
                                                If CamingColor = "Brass" Then
                                                    SlabCaming = "B"
                                                ElseIf CamingColor = "Nickel" Then
                                                    SlabCaming = "N"
                                                ElseIf CamingColor = "Patina" Then
                                                    SlabCaming = "P"
                                                End If
                                            ElseIf SlabDecorativeGlassDesign = "Regency" Then
                                                SlabDoorSeries = "REGY"
                                                If CamingColor = "Brass" Then
                                                    SlabCaming = "B"
                                                ElseIf CamingColor = "Satin Nickel" Then
                                                    SlabCaming = "S"
                                                End If
                                            ElseIf SlabDecorativeGlassDesign = "Solitude" Then
                                                SlabDoorSeries = "SLTN"
                                                SlabCaming = "N"
                                            End If
                                            SlabStyle = SlabPanelStyle
                                        End If
                                    ElseIf SlabPanelType = "Standard" And SlabPanelGrain = "Oak" Then
                                        SlabTexture = "TF"
                                        SlabTFGrain = "OF"

                                        If SlabPanelWithGlass = "No Glass" Then
                                            SlabGlass = "False"
                                            SlabStyle = SlabPanelStyle
                                        ElseIf SlabPanelWithGlass = "Non-Decorative" Then
                                            SlabGlass = "True"
                                            SlabBlinds = "False"
                                            SlabVentOption = False
                                            SlabGrilleOption = False
                                            SlabGlassOption = "CL"
                                            SlabStyle = SlabPanelStyle
                                        ElseIf SlabPanelWithGlass = "Glass With Blinds" And (GlassSize.StartsWith("Clear Glass White Blinds")) Then
                                            SlabGlass = "True"
                                            SlabGlassOption = "CL"
                                            SlabBlinds = "True"
                                            SlabBlindOption = "DB"
                                            SlabGrilleOption = False
                                            SlabStyle = SlabPanelStyle & "WH"
                                        ElseIf SlabPanelWithGlass = "Glass With Blinds" And (GlassSize.StartsWith("Clear Glass Tan Blinds")) Then
                                            SlabGlass = "True"
                                            SlabGlassOption = "CL"
                                            SlabBlinds = "True"
                                            SlabBlindOption = "DB"
                                            SlabGrilleOption = False
                                            SlabStyle = SlabPanelStyle & "SA"
                                        ElseIf SlabPanelWithGlass = "Glass With Blinds" And (GlassSize.StartsWith("Low-E Glass White Blinds")) Then
                                            SlabGlass = "True"
                                            SlabGlassOption = "LE"
                                            SlabBlinds = "True"
                                            SlabBlindOption = "DB"
                                            SlabGrilleOption = False
                                            SlabStyle = SlabPanelStyle & "WH"
                                        ElseIf SlabPanelWithGlass = "Glass With Blinds" And (GlassSize.StartsWith("Low-E Glass Tan Blinds")) Then
                                            SlabGlass = "True"
                                            SlabGlassOption = "LE"
                                            SlabBlinds = "True"
                                            SlabBlindOption = "DB"
                                            SlabGrilleOption = False
                                            SlabStyle = SlabPanelStyle & "SA"
                                        ElseIf SlabPanelWithGlass = "Decorative" Then
                                            SlabGlass = "True"
                                            SlabGlassOption = "DEC"
                                            If SlabDecorativeGlassDesign = "Capella" Then
                                                SlabDoorSeries = "CAPE"
                                                SlabCaming = "P"
                                            ElseIf SlabDecorativeGlassDesign = "Catalina" Then
                                                SlabDoorSeries = "CATA"
                                                SlabCaming = "W"
                                            ElseIf SlabDecorativeGlassDesign = "Harrison" Then
                                                SlabDoorSeries = "HARS"
                                                If CamingColor = "Brass" Then
                                                    SlabCaming = "B"
                                                ElseIf CamingColor = "Nickel" Then
                                                    SlabCaming = "N"
                                                ElseIf CamingColor = "Patina" Then
                                                    SlabCaming = "P"
                                                End If
                                            ElseIf SlabDecorativeGlassDesign = "Heartland" Then
                                                SlabDoorSeries = "HRTP"
                                                SlabCaming = "P"
                                            ElseIf SlabDecorativeGlassDesign = "Martiel" Then
                                                SlabDoorSeries = "MARP"
                                                SlabCaming = "P"
                                            ElseIf SlabDecorativeGlassDesign = "Monterey" Then
                                                SlabDoorSeries = "MONT"
                                                If CamingColor = "Patina" Then
                                                    SlabCaming = "P"
                                                ElseIf CamingColor = "Satin Nickel" Then
                                                    SlabCaming = "S"
                                                End If
                                            ElseIf SlabDecorativeGlassDesign = "Oxford" Then
                                                SlabDoorSeries = "OXFD"
                                                If CamingColor = "Brass" Then
                                                    SlabCaming = "B"
                                                ElseIf CamingColor = "Nickel" Then
                                                    SlabCaming = "N"
                                                ElseIf CamingColor = "Patina" Then
                                                    SlabCaming = "P"
                                                End If
                                            ElseIf SlabDecorativeGlassDesign = "Regency" Then
                                                SlabDoorSeries = "REGY"
                                                If CamingColor = "Brass" Then
                                                    SlabCaming = "B"
                                                ElseIf CamingColor = "Satin Nickel" Then
                                                    SlabCaming = "S"
                                                End If
                                            ElseIf SlabDecorativeGlassDesign = "Solitude" Then
                                                SlabDoorSeries = "SLTN"
                                                SlabCaming = "N"
                                            End If
                                            SlabStyle = SlabPanelStyle
                                        End If
                                    ElseIf SlabPanelType = "Deluxe" Then
                                        SlabTexture = "TF"

                                        If SlabPanelGrain = "Oak" Then
                                            SlabTFGrain = "TLOF"
                                        ElseIf SlabPanelGrain = "Cherry" Then
                                            SlabTFGrain = "TLCF"
                                        ElseIf SlabPanelGrain = "Mahogany" Then
                                            SlabTFGrain = "TLMF"
                                        ElseIf SlabPanelGrain = "Fir" Then
                                            SlabTFGrain = "TLFF"
                                        End If

                                        ' Non-decorative deluxe glass is LE whether or not the
                                        ' style contains SDL.
                                        If SlabPanelWithGlass = "No Glass" Then
                                            SlabGlass = "False"
                                        ElseIf SlabPanelWithGlass = "Non-Decorative" Then
                                            SlabGlass = "True"
                                            SlabGlassOption = "LE"

                                            If SlabPanelStyle.Contains("SDL") Then
                                                SlabGlassOption = "LE"
                                            End If

                                        ElseIf SlabPanelWithGlass = "Decorative" Then
                                            SlabGlass = "True"
                                            SlabGlassOption = "DEC"
                                            If SlabDecorativeGlassDesign = "Capella" Then
                                                SlabDoorSeries = "CAPE"
                                                SlabCaming = "P"
                                            ElseIf SlabDecorativeGlassDesign = "Catalina" Then
                                                SlabDoorSeries = "CATA"
                                                SlabCaming = "W"
                                            ElseIf SlabDecorativeGlassDesign = "Harrison" Then
                                                SlabDoorSeries = "HARS"
                                                If CamingColor = "Brass" Then
                                                    SlabCaming = "B"
                                                ElseIf CamingColor = "Nickel" Then
                                                    SlabCaming = "N"
                                                ElseIf CamingColor = "Patina" Then
                                                    SlabCaming = "P"
                                                End If
                                            ElseIf SlabDecorativeGlassDesign = "Heartland" Then
                                                SlabDoorSeries = "HRTP"
                                                SlabCaming = "P"
                                            ElseIf SlabDecorativeGlassDesign = "Martiel" Then
                                                SlabDoorSeries = "MARP"
                                                SlabCaming = "P"
                                            ElseIf SlabDecorativeGlassDesign = "Monterey" Then
                                                SlabDoorSeries = "MONT"
                                                If CamingColor = "Patina" Then
                                                    SlabCaming = "P"
                                                ElseIf CamingColor = "Satin Nickel" Then
                                                    SlabCaming = "S"
                                                End If
                                            ElseIf SlabDecorativeGlassDesign = "Oxford" Then
                                                SlabDoorSeries = "OXFD"
                                                If CamingColor = "Brass" Then
                                                    SlabCaming = "B"
                                                ElseIf CamingColor = "Nickel" Then
                                                    SlabCaming = "N"
                                                ElseIf CamingColor = "Patina" Then
                                                    SlabCaming = "P"
                                                End If
                                            ElseIf SlabDecorativeGlassDesign = "Regency" Then
                                                SlabDoorSeries = "REGY"
                                                If CamingColor = "Brass" Then
                                                    SlabCaming = "B"
                                                ElseIf CamingColor = "Satin Nickel" Then
                                                    SlabCaming = "S"
                                                End If
                                            ElseIf SlabDecorativeGlassDesign = "Solitude" Then
                                                SlabDoorSeries = "SLTN"
                                                SlabCaming = "N"
                                            End If
                                        End If
                                        SlabStyle = SlabPanelStyle
                                    ElseIf SlabPanelType = "Rustic" Then
                                        SlabTexture = "TF"
                                        SlabTFGrain = "RMF"

                                        SlabGlass = "False"
                                        If SlabHinging = "SDLT" Then
                                            SlabGlass = "True"
                                        End If
                                        SlabStyle = SlabPanelStyle
                                    ElseIf SlabPanelType = "Craftsman" Then
                                        SlabTexture = "TF"
                                        SlabTFGrain = "FF"
                                        SlabGlass = "True"
                                        SlabGlassOption = "DEC"
                                        SlabDoorSeries = "FGF"
                                        SlabCaming = "P"
                                        SlabGrilleOption = False
                                        SlabGrilleColor = "W"
                                        SlabBlinds = "False"
                                        SlabStyle = SlabPanelStyle
                                    End If

                                    ' Runs after the type branches and replaces their style. Flush
                                    ' glazed 10 becomes 10X with glass option XCOM, 606 becomes
                                    ' 201, and deluxe cherry styles 24, 24AT and 24PAT get their
                                    ' own replacements.
                                    If SlabPanelStyle = "10 (Flush Glazed)" Then
                                        SlabStyle = "10X"
                                        SlabGlassOption = "XCOM"
                                    ElseIf SlabPanelStyle = "606" Then
                                        SlabStyle = "201"
                                    ElseIf SlabPanelType = "Deluxe" And SlabPanelGrain = "Cherry" Then
                                        If SlabPanelStyle = "24" Then
                                            SlabStyle = "34"
                                        ElseIf SlabPanelStyle = "24AT" Then
                                            SlabStyle = "34AT-R"
                                        ElseIf SlabPanelStyle = "24PAT" Then
                                            SlabStyle = "34PAT-R"
                                        End If
                                    End If

                                    ' Rebuilt from the raw Panel Style, so the N suffix replaces
                                    ' any earlier suffix or replacement for the Solitude design.
                                    If SlabDecorativeGlassDesign = "Solitude" Then
                                        SlabStyle = SlabPanelStyle & "N"
                                    End If

                                    ' Slab is kept when the panel count is not 2, 3 or 4, or when
                                    ' the bill name matches no case.
                                    EDIHideKey = "Slab" 'Start with default value

                                    ' A Single compares equal to the Case values, so 2.0 matches
                                    ' Case 2. Panel bills take their position from the bill
                                    ' number.
                                    Select Case SlabPanelsWide
                                        Case 2
                                            Select Case PanelBom.Name
                                                Case "Panel 1"
                                                    EDIHideKey = "Left Slab"
                                                Case "Panel 2"
                                                    EDIHideKey = "Right Slab"
                                                ' In Loose Component Parts the position follows the
                                                ' order in which matching parts were met. For
                                                ' example, with two panels wide, the first counted
                                                ' part gets Left Slab and the second Right Slab.
                                                Case "Loose Component Parts"
                                                    If DoorItemCount = 1 Then
                                                        EDIHideKey = "Left Slab"
                                                    ElseIf DoorItemCount = 2 Then
                                                        EDIHideKey = "Right Slab"
                                                    End If
                                            End Select
                                        Case 3
                                            Select Case PanelBom.Name
                                                Case "Panel 1"
                                                    EDIHideKey = "Left Slab"
                                                Case "Panel 2"
                                                    EDIHideKey = "Center Slab"
                                                Case "Panel 3"
                                                    EDIHideKey = "Right Slab"
                                                Case "Loose Component Parts"
                                                    If DoorItemCount = 1 Then
                                                        EDIHideKey = "Left Slab"
                                                    ElseIf DoorItemCount = 2 Then
                                                        EDIHideKey = "Center Slab"
                                                    ElseIf DoorItemCount = 3 Then
                                                        EDIHideKey = "Right Slab"
                                                    End If
                                            End Select
                                        Case 4
                                            Select Case PanelBom.Name
                                                Case "Panel 1"
                                                    EDIHideKey = "Left Slab"
                                                Case "Panel 2"
                                                    EDIHideKey = "Left Center Slab"
                                                Case "Panel 3"
                                                    EDIHideKey = "Right Center Slab"
                                                Case "Panel 4"
                                                    EDIHideKey = "Right Slab"
                                                Case "Loose Component Parts"
                                                    If DoorItemCount = 1 Then
                                                        EDIHideKey = "Left Slab"
                                                    ElseIf DoorItemCount = 2 Then
                                                        EDIHideKey = "Left Center Slab"
                                                    ElseIf DoorItemCount = 3 Then
                                                        EDIHideKey = "Right Center Slab"
                                                    ElseIf DoorItemCount = 4 Then
                                                        EDIHideKey = "Right Slab"
                                                    End If
                                            End Select
                                    End Select

                                    ' Handing comes from an attribute lookup keyed by hinging,
                                    ' slab position and operation, so the same hinging answer can
                                    ' give different handing for each slab.
                                    SlabHanding = CommonConstants.PK_LookupAttribute(w, "202", SlabHinging, EDIHideKey, SlabOperation)
                                    ' Same code scheme as the door unit, but driven by the
                                    ' looked-up handing instead of the raw Hinging answer.
                                    If SlabOperation = "Inswing" Then
                                        If SlabHanding = "L" Then
                                            SlabHangingType = "HLIS"
                                        ElseIf SlabHanding = "R" Then
                                            SlabHangingType = "HRIS"
                                        End If
                                    ElseIf SlabOperation = "Outswing" Then
                                        If SlabHanding = "L" Then
                                            SlabHangingType = "HLOS"
                                        ElseIf SlabHanding = "R" Then
                                            SlabHangingType = "HROS"
                                        End If
                                    End If
                                    If SlabHanding = "S" Then
                                        SlabHangingType = "F"
                                    End If

                                    ' Same width table as the door unit. For double widths the
                                    ' single-slab size also replaces the nominal size used by the
                                    ' price queries.
                                    If SlabCallWidth = "2-0" Then
                                        SlabWidth = "24"
                                    ElseIf SlabCallWidth = "2-4" Then
                                        SlabWidth = "28"
                                    ElseIf SlabCallWidth = "2-6" Then
                                        SlabWidth = "30"
                                    ElseIf SlabCallWidth = "2-8" Then
                                        SlabWidth = "32"
                                    ElseIf SlabCallWidth = "2-10" Then
                                        SlabWidth = "34"
                                    ElseIf SlabCallWidth = "3-0" Then
                                        SlabWidth = "36"
                                    ElseIf SlabCallWidth = "3-6" Then
                                        SlabWidth = "42"
                                    ElseIf SlabCallWidth = "1-0" Then
                                        SlabWidth = "12"
                                    ElseIf SlabCallWidth = "1-2" Then
                                        SlabWidth = "14"
                                    ElseIf SlabCallWidth = "4-0" Then
                                        ' For example, call width 5-0 (60 in) gives width 30 and
                                        ' nominal size 2-6, so the panel is priced as one 2-6
                                        ' slab.
                                        SlabWidth = "24"
                                        SlabNominalSizeWithoutPanelCost = "2-0"
                                    ElseIf SlabCallWidth = "4-4" Then
                                        SlabWidth = "28"
                                        SlabNominalSizeWithoutPanelCost = "2-4"
                                    ElseIf SlabCallWidth = "5-0" Then
                                        SlabWidth = "30"
                                        SlabNominalSizeWithoutPanelCost = "2-6"
                                    ElseIf SlabCallWidth = "5-4" Then
                                        SlabWidth = "32"
                                        SlabNominalSizeWithoutPanelCost = "2-8"
                                    ElseIf SlabCallWidth = "5-8" Then
                                        SlabWidth = "34"
                                        SlabNominalSizeWithoutPanelCost = "2-10"
                                    ElseIf SlabCallWidth = "6-0" Then
                                        SlabWidth = "36"
                                        SlabNominalSizeWithoutPanelCost = "3-0"
                                    ElseIf SlabCallWidth = "7-0" Then
                                        SlabWidth = "42"
                                        SlabNominalSizeWithoutPanelCost = "3-6"
                                    End If

                                    ' The same nearest-larger-height search as the door unit,
                                    ' writing WSC_Height and SlabCutDownValue instead.
                                    If SlabCallHeight = "Custom" Then
                                        SlabCutDown = True
                                        SlabCutDownValue = SlabCutDownHeight
                                        SlabCutDownValue = SharedLibrary.MathHelpers.Round(CType(SlabCutDownHeight, Double), 0.0625, GeneralMath.RoundDirection.Normal)
                                        SlabCallHeightAnswer = 999 'a huge unreal CallHeight
                                        For Each SlabHeightAnswer In w.Dimensions.Item("Call Height").Answers
                                            If SlabHeightAnswer.Visible = True Then ' Per PTS 141 Trap invisible answers
                                                SlabTemp = SlabHeightAnswer.HelpDescription
                                                SlabTemp = Replace(SlabTemp, "BSH", "")
                                                SlabTemp = Replace(SlabTemp, Chr(34), "") 'removes quotes

                                                If SlabTemp <> "" Then
                                                    If CommonConstants.Frac2Num(SlabTemp) > w.Height And CommonConstants.Frac2Num(SlabTemp) < SlabCallHeightAnswer Then
                                                        SlabCallHeight = SlabHeightAnswer.DisplayName
                                                        SlabCallHeightAnswer = CommonConstants.Frac2Num(SlabTemp)
                                                        If SlabCallHeight = "6-8" Then
                                                            WSC_Height = "80"
                                                        ElseIf SlabCallHeight = "7-0" Then
                                                            WSC_Height = "84"
                                                        ElseIf SlabCallHeight = "8-0" Then
                                                            WSC_Height = "96"
                                                        End If
                                                    End If
                                                End If
                                            End If
                                        Next

                                        SlabCallHeight = "Custom"
                                    End If

                                    If SlabCallHeight = "6-8" Then
                                        WSC_Height = "80"
                                    ElseIf SlabCallHeight = "7-0" Then
                                        WSC_Height = "84"
                                    ElseIf SlabCallHeight = "8-0" Then
                                        WSC_Height = "96"
                                    End If

                                    ' Any style containing Custom sends glass False, whatever the
                                    ' glass branches chose.
                                    If SlabPanelStyle.Contains("Custom") Then
                                        SlabGlass = "False"
                                    End If

                                    ' The 1-0 and 1-2 widths are sidelites. They send line SL and
                                    ' unit type SIDE, and certain styles get the -SL suffix
                                    ' appended to the style chosen so far.
                                    If ((SlabCallWidth = "1-0") Or (SlabCallWidth = "1-2")) Then
                                        SO_ExtUnitLine = "SL"
                                        'For sidelites, override product code
                                        If SlabPanelStyle.Contains("3CSPRP") Or SlabPanelStyle.Contains("422") Or SlabPanelStyle.Contains("692") Or SlabPanelStyle.Contains("819") Or SlabPanelStyle.Contains("694") Then
                                            SlabStyle &= "-SL"
                                        End If

                                        SlabExtUnitType = "SIDE"
                                    Else
                                        SO_ExtUnitLine = "DOOR"
                                    End If

                                    ' A dentil shelf on the exterior sends True. For Deluxe panels
                                    ' the style is rebuilt from the raw Panel Style plus D, which
                                    ' replaces any earlier suffix.
                                    If DentilShelfOnExterior = "Dentil Shelf on Exterior" Then
                                        SO_EDIDentil = "True"
                                        If SlabPanelType = "Deluxe" Then
                                            SlabStyle = SlabPanelStyle & "D"
                                        End If
                                    End If

                                    ' Listed lock types ask for multi-lock. The width check below
                                    ' then cancels it for any width other than 32 or 36.
                                    If SO_LockType.Contains("Multi-Point") Or SO_LockType.Contains("Single Point") Or SO_LockType = "No Lock - Bore Options w/ 2 Point Flush Bolt" Or SO_LockType = "No Lock - Display Bore Options" Or SO_LockType = "No Lock - No Prep" Then
                                        SlabMultiLock = "True"
                                    End If

                                    ' Option Strict Off turns the Boolean False into the text
                                    ' False, so the instruction value has the same form as the
                                    ' True case.
                                    If Not (SlabWidth = "32" Or SlabWidth = "36") Then
                                        SlabMultiLock = False
                                    End If

                                    ' Either side being stained turns the slab prefinish on.
                                    If SashExt = "Stained" Or SashInt = "Stained" Then
                                        SlabPreFinish = "True"
                                    End If

                                    ' Without prefinish both finish codes are cleared. The color
                                    ' table below still runs afterwards and sets a code for any
                                    ' listed color.
                                    If SlabPreFinish = "False" Then
                                        SO_PreFinishExtSlab = ""
                                        SO_PreFinishIntSlab = ""
                                    End If

                                    ' Exterior and interior colors map separately to the
                                    ' three-letter codes sent as the door prefinish types.
                                    If ExtColor = "Red Wheat" Then
                                        SO_PreFinishExtSlab = "PRO"
                                    ElseIf ExtColor = "Sunset Oak" Then
                                        SO_PreFinishExtSlab = "WAL"
                                    ElseIf ExtColor = "Light Oak 998" Then
                                        SO_PreFinishExtSlab = "ESP"
                                    ElseIf ExtColor = "Spiced Walnut" Then
                                        SO_PreFinishExtSlab = "LIG"
                                    ElseIf ExtColor = "Cherry" Then
                                        SO_PreFinishExtSlab = "PAP"
                                    End If

                                    If IntColor = "Red Wheat" Then
                                        SO_PreFinishIntSlab = "PRO"
                                    ElseIf IntColor = "Sunset Oak" Then
                                        SO_PreFinishIntSlab = "WAL"
                                    ElseIf IntColor = "Light Oak 998" Then
                                        SO_PreFinishIntSlab = "ESP"
                                    ElseIf IntColor = "Spiced Walnut" Then
                                        SO_PreFinishIntSlab = "LIG"
                                    ElseIf IntColor = "Cherry" Then
                                        SO_PreFinishIntSlab = "PAP"
                                    End If

                                    ' The dentil shelf takes the exterior slab finish code only
                                    ' when there is a dentil shelf and prefinish is on. Otherwise
                                    ' it keeps UF.
                                    If CBool(SO_EDIDentil) And SlabPreFinish = "True" Then
                                        DentilPreFinish = SO_PreFinishExtSlab
                                    End If
                                End If

                                ' Header, line and identity instructions go only onto
                                ' special-order parts. The kind-specific instructions below are
                                ' added to every matching part.
                                If PanelPart.SpecialOrder = True Then
                                    AddNewPartInstruction(PanelPart, "EDI-H ErpId", SlabErpID)
                                    AddNewPartInstruction(PanelPart, "EDI-H ShipToAddressID", SlabShipToAddressID)

                                    AddNewPartInstruction(PanelPart, "EDI-L PartNumber", SlabPartNumber)
                                    AddNewPartInstruction(PanelPart, "EDI-L InstanceId", SlabInstanceID)
                                    AddNewPartInstruction(PanelPart, "EDI-L ApplicationId", SlabApplicationID)
                                    AddNewPartInstruction(PanelPart, "EDI-L ServiceUrl", SlabServiceUrl)
                                    AddNewPartInstruction(PanelPart, "EDI-L UOM", SlabUOM)

                                    AddNewPartInstruction(PanelPart, "EDI-C Ruleset", SlabRuleSet)
                                    AddNewPartInstruction(PanelPart, "EDI-C Profile", SlabProfile)
                                    AddNewPartInstruction(PanelPart, "EDI-C Namespace", SlabNameSpace)

                                    AddNewPartInstruction(PanelPart, "EDI-C BillTo", SlabBillTo)
                                    AddNewPartInstruction(PanelPart, "EDI-C Company", SlabCompany)
                                    AddNewPartInstruction(PanelPart, "EDI-C ShipTo", SlabShipTo)
                                    AddNewPartInstruction(PanelPart, "EDI-C InstallType", SlabInstallType)
                                    AddNewPartInstruction(PanelPart, "EDI-C ExtUnitType", SlabExtUnitType)
                                    AddNewPartInstruction(PanelPart, "EDI-C ConfigType", SlabConfigType)
                                    AddNewPartInstruction(PanelPart, "EDI-C DC_SlabType", SO_ExtUnitLine)
                                    AddNewPartInstruction(PanelPart, "EDI-C OSWS", SlabOSWS)
                                End If

                                ' Glass parts send the glass and style codes with component GLASS
                                ' and a price looked up directly by Glass Size.
                                If SO_SideLiteType = "Glass" Then
                                    AddNewPartInstruction(PanelPart, "EDI-C Glass", SlabGlass)
                                    AddNewPartInstruction(PanelPart, "EDI-C Texture", SlabTexture)
                                    AddNewPartInstruction(PanelPart, "EDI-C TFGrain", SlabTFGrain)
                                    AddNewPartInstruction(PanelPart, "EDI-C BlindOption", SlabBlindOption)
                                    AddNewPartInstruction(PanelPart, "EDI-C Blinds", SlabBlinds)
                                    AddNewPartInstruction(PanelPart, "EDI-C Caming", SlabCaming)
                                    AddNewPartInstruction(PanelPart, "EDI-C DoorSeries", SlabDoorSeries)
                                    AddNewPartInstruction(PanelPart, "EDI-C GlassOption", SlabGlassOption)
                                    AddNewPartInstruction(PanelPart, "EDI-C GrilleColor", SlabGrilleColor)
                                    AddNewPartInstruction(PanelPart, "EDI-C GrilleOption", SlabGrilleOption)
                                    AddNewPartInstruction(PanelPart, "EDI-C Height", WSC_Height)
                                    AddNewPartInstruction(PanelPart, "EDI-C Style", SlabStyle)
                                    If SlabPanelStyle.Contains("Custom") Then
                                        AddNewPartInstruction(PanelPart, "EDI-C CustomPanelStyle", CustomPanelStyle)
                                    End If

                                    AddNewPartInstruction(PanelPart, "EDI-C VentOption", SlabVentOption)
                                    AddNewPartInstruction(PanelPart, "EDI-C Width", SlabWidth)

                                    AddNewPartInstruction(PanelPart, "EDI-C DC_SlabComponent", "GLASS")
                                    AddNewPartInstruction(PanelPart, "EDI-C DC_ComponentType", "SLAB")

                                    'Get item price
                                    Dim GlassPriceKey As String
                                    Dim GlassPrice As String

                                    GlassPriceKey = GlassSize
                                    ' Price comes from a single attribute lookup keyed by the
                                    ' Glass Size answer, with no add-ons, and is sent unchanged as
                                    ' price, cost and EDI price.
                                    GlassPrice = CommonConstants.PK_LookupAttribute(w, "360", GlassPriceKey, "-", "-")
                                    AddNewPartInstruction(PanelPart, "Price", GlassPrice)
                                    AddNewPartInstruction(PanelPart, "Cost", GlassPrice)
                                    AddNewPartInstruction(PanelPart, "EDI-C Price", GlassPrice)

                                    ' set lead time for standard sizes.
                                    Dim PurchLeadTime As String
                                    ' The default lead time is 3. The rules below raise it and
                                    ' never lower it.
                                    PurchLeadTime = "3"

                                    ' VB evaluates And before Or, so this means (style 686-RLB and
                                    ' casing 8-0) or any custom style.
                                    If SlabPanelStyle = "686-RLB" And SlabCasingSize = "8-0" Or SlabPanelStyle.Contains("Custom") Then
                                        PurchLeadTime = "20"
                                    End If

                                    ' Custom sizes
                                    If SlabCallHeight = "Custom" Then
                                        ' A custom call height raises only the default 3 to 4. A
                                        ' lead time already at 20 is kept.
                                        If PurchLeadTime = "3" Then
                                            PurchLeadTime = "4"
                                        End If
                                    End If

                                    ' Set leadtimes for glass sizes that need extra material
                                    If SlabUnitType = "Glass Only" AndAlso (GlassSize = "Martiel 22"" x 80""" And CamingColor = "Patina" Or GlassSize = "Regency 22"" x 80""" And CamingColor = "Brass" Or GlassSize = "Regency 8"" x 42""" And CamingColor = "Brass" Or GlassSize = "Regency 8"" x 42""" And CamingColor = "Satin Nickel" Or GlassSize = "Regency 23 3/4"" x 15""" And CamingColor = "Satin Nickel" Or GlassSize = "Solitude 22"" x 80""" And CamingColor = "Nickel" Or GlassSize = "Solitude 8"" x 42""" And CamingColor = "Nickel" Or GlassSize = "Harrison 8"" x 64""" And CamingColor = "Patina") Then
                                        ' Applies only to Glass Only units. Inside the parentheses
                                        ' each size is paired with one caming color, because And
                                        ' binds tighter than Or.
                                        PurchLeadTime = "20"
                                    End If

                                    ' Rush lead time is always 1, whatever the standard lead time
                                    ' is.
                                    AddNewPartInstruction(PanelPart, "Purchased Leadtime", PurchLeadTime)

                                    'set rush leadtime if quote is a rush order 1 wk or 5 business days
                                    AddNewPartInstruction(PanelPart, "Rush Purchased Leadtime", "1")

                                ElseIf SO_SideLiteType = "Panel" Then
                                    ' Slab panels send the full configuration set, including
                                    ' hinging, multi-lock, prefinish codes and dentil shelf, with
                                    ' component SLAB.
                                    AddNewPartInstruction(PanelPart, "EDI-C Glass", SlabGlass)
                                    AddNewPartInstruction(PanelPart, "EDI-C Texture", SlabTexture)
                                    AddNewPartInstruction(PanelPart, "EDI-C TFGrain", SlabTFGrain)
                                    AddNewPartInstruction(PanelPart, "EDI-C BlindOption", SlabBlindOption)
                                    AddNewPartInstruction(PanelPart, "EDI-C Blinds", SlabBlinds)
                                    AddNewPartInstruction(PanelPart, "EDI-C Caming", SlabCaming)
                                    AddNewPartInstruction(PanelPart, "EDI-C DoorSeries", SlabDoorSeries)
                                    AddNewPartInstruction(PanelPart, "EDI-C GlassOption", SlabGlassOption)
                                    AddNewPartInstruction(PanelPart, "EDI-C GrilleColor", SlabGrilleColor)
                                    AddNewPartInstruction(PanelPart, "EDI-C GrilleOption", SlabGrilleOption)
                                    AddNewPartInstruction(PanelPart, "EDI-C Height", WSC_Height)
                                    AddNewPartInstruction(PanelPart, "EDI-C Hinging", SlabHangingType)
                                    AddNewPartInstruction(PanelPart, "EDI-C MultiLock", SlabMultiLock)
                                    AddNewPartInstruction(PanelPart, "EDI-C PreFinishSame", SlabPreFinishSame)
                                    AddNewPartInstruction(PanelPart, "EDI-C SlabPreFinish", SlabPreFinish)
                                    AddNewPartInstruction(PanelPart, "EDI-C Style", SlabStyle)
                                    If SlabPanelStyle.Contains("Custom") Then
                                        AddNewPartInstruction(PanelPart, "EDI-C CustomPanelStyle", CustomPanelStyle)
                                    End If

                                    AddNewPartInstruction(PanelPart, "EDI-C VentOption", SlabVentOption)
                                    AddNewPartInstruction(PanelPart, "EDI-C Width", SlabWidth)
                                    AddNewPartInstruction(PanelPart, "EDI-C DC_SlabComponent", "SLAB")
                                    AddNewPartInstruction(PanelPart, "EDI-C DC_ComponentType", "SLAB")

                                    AddNewPartInstruction(PanelPart, "EDI-C DoorPreFinishExt_PreFinishType", SO_PreFinishExtSlab)
                                    AddNewPartInstruction(PanelPart, "EDI-C DoorPreFinishInt_PreFinishType", SO_PreFinishIntSlab)

                                    AddNewPartInstruction(PanelPart, "EDI-C DentilShelf", SO_EDIDentil)
                                    AddNewPartInstruction(PanelPart, "EDI-C CloserPrep", SlabCloserPrep)

                                    ''''''''''''''''''''''''
                                    ' get price

                                    Dim PanelValues() As String
                                    ' Built from the attribute cost and then adjusted by cut-down,
                                    ' stain, multi-point, dentil shelf and saddle amounts.
                                    Dim PanelPrice As Single

                                    ' Same pattern as the door-unit price query, built from the
                                    ' slab answers and the possibly single-slab nominal size.
                                    ' Field index 4 of Attr3 from the last matching row is the
                                    ' cost.
                                    SlabCmd = "SELECT Attr3 FROM Attributes WHERE "
                                    SlabCmd = SlabCmd & "Attr1 like '%" & SqlText(SlabSashMaterial) & "::" & SqlText(SlabPanelGrain) & "%'"
                                    SlabCmd = SlabCmd & " AND Attr2 like '%" & SqlText(SlabPanelType) & "::" & SqlText(SlabNominalSizeWithoutPanelCost) & "%'"
                                    SlabCmd = SlabCmd & " AND Attr3 like '%" & SqlText(SlabPanelWithGlass) & "::" & SqlText(SlabDecorativeGlassDesign) & "%::" & SqlText(SlabCasingSize) & "%'"
                                    SlabCmd = SlabCmd & " AND AttrValue like '%" & SqlText(SlabPanelStyle) & "::%'"
                                    SlabCmd = SlabCmd & " AND GroupID = 359"
                                    FillAttributeDataset(SlabCmd, SlabTable)
                                    For Each SlabRow In SlabTable.Rows
                                        SlabLookupText = SlabRow.Item("Attr3").ToString
                                    Next

                                    PanelValues = Split(SlabLookupText, "::")
                                    If UBound(PanelValues) >= 4 Then
                                        SlabPanelCost = PanelValues(4)
                                    End If

                                    PanelPrice = CommonConstants.Frac2Num(SlabPanelCost)

                                    ' Price fix for panels
                                    Dim SaddleStainPrice As Single, SashStainPrice As Single
                                    SashStainPrice = 0
                                    SaddleStainPrice = 0
                                    ' Either side stained adds the one-side stain price, with a
                                    ' separate price for SDLT sidelites. A created saddle also
                                    ' sets a saddle stain amount.
                                    If SashExt = "Stained" Or SashInt = "Stained" Then
                                        If SlabHinging <> "SDLT" Then
                                            SashStainPrice = w.LookupPricingAttr("Panel Stain", "637", "-", "-", SlabPriceBook)
                                        Else 'Sidelight
                                            SashStainPrice = w.LookupPricingAttr("SL Panel Stain", "637", "-", "-", SlabPriceBook)
                                        End If
                                        If EDI_Saddle = True Then
                                            SaddleStainPrice = w.LookupPricingAttr("Saddle Stain", "637", "-", "-", SlabPriceBook)
                                        End If
                                    End If
                                    ' Both sides stained replaces the one-side price with the
                                    ' both-sides price instead of adding to it.
                                    If SashExt = "Stained" And SashInt = "Stained" Then
                                        If SlabHinging <> "SDLT" Then
                                            SashStainPrice = w.LookupPricingAttr("Panel Stain InOut", "637", "-", "-", SlabPriceBook)
                                        Else 'Sidelight
                                            SashStainPrice = w.LookupPricingAttr("SL Panel Stain InOut", "637", "-", "-", SlabPriceBook)
                                        End If
                                    End If

                                    ' Differs from the price query in matching Glass Size instead
                                    ' of the decorative design, and in reading AttrValue. Its
                                    ' fields give the EDI ability flag and the lead time.
                                    SlabCmd = "SELECT AttrValue FROM Attributes WHERE "
                                    SlabCmd = SlabCmd & "Attr1 like '%" & SqlText(SlabSashMaterial) & "::" & SqlText(SlabPanelGrain) & "%'"
                                    SlabCmd = SlabCmd & " AND Attr2 like '%" & SqlText(SlabPanelType) & "::" & SqlText(SlabNominalSizeWithoutPanelCost) & "%'"
                                    SlabCmd = SlabCmd & " AND Attr3 like '%" & SqlText(SlabPanelWithGlass) & "::" & SqlText(GlassSize) & "%::" & SqlText(SlabCasingSize) & "%'"
                                    SlabCmd = SlabCmd & " AND AttrValue like '%" & SqlText(SlabPanelStyle) & "::%'"
                                    SlabCmd = SlabCmd & " AND GroupID = 359"

                                    Dim PanelAttrValue As String
                                    PanelAttrValue = ""
                                    FillAttributeDataset(SlabCmd, SlabTable)
                                    For Each SlabRow In SlabTable.Rows
                                        PanelAttrValue = SlabRow.Item("AttrValue").ToString
                                    Next
                                    ' An empty result splits to one element, so the checks below
                                    ' keep EDIAbility True and the lead time at its default.
                                    PanelValues = Split(PanelAttrValue, "::")

                                    Dim EDIAbility As Boolean
                                    ' Only the text No in field index 4 marks the panel as not
                                    ' EDI-able. Missing fields leave it True.
                                    EDIAbility = True
                                    If UBound(PanelValues) >= 4 Then
                                        If PanelValues(4) = "No" Then
                                            EDIAbility = False
                                        End If
                                    End If

                                    Dim MultiPointCost As Single
                                    MultiPointCost = 0
                                    ' A multi-point lock costs extra only on panels marked not
                                    ' EDI-able.
                                    If (SO_LockType.Contains("Multi-Point") Or SO_LockType.Contains("Single Point") Or SO_LockType = "No Lock - Bore Options w/ 2 Point Flush Bolt" Or SO_LockType = "No Lock - Display Bore Options") And Not EDIAbility Then
                                        MultiPointCost = w.LookupPricingAttr("MultiPoint", "637", "-", "-", SlabPriceBook)
                                    End If

                                    Dim DentilShelfStainPrice As Single
                                    DentilShelfStainPrice = 0
                                    ' Subtracted because the dentil shelf part carries its own
                                    ' stain price. It applies only when the shelf is exterior and
                                    ' the exterior is stained.
                                    If DentilShelfOnExterior = "Dentil Shelf on Exterior" And SashExt = "Stained" Then
                                        DentilShelfStainPrice = w.LookupPricingAttr("Dentil Shelf Stain", "637", "-", "-", SlabPriceBook)
                                    End If

                                    Dim CutDownPrice As Single
                                    CutDownPrice = 0
                                    ' Cut-down pricing applies only to custom heights. Doors use
                                    ' the kind-1 or kind-2 price and SDLT sidelites use their own
                                    ' price.
                                    If SlabCallHeight.Contains("Custom") Then
                                        If SlabHinging <> "SDLT" Then
                                            If KDoor1CutDown Then
                                                CutDownPrice = w.LookupPricingAttr("CutDown1", "635", "-", "-", SlabPriceBook)
                                            ElseIf KDoor2CutDown Then
                                                CutDownPrice = w.LookupPricingAttr("CutDown2", "635", "-", "-", SlabPriceBook)
                                            End If
                                        Else
                                            CutDownPrice = w.LookupPricingAttr("SLCutdown", "635", "-", "-", SlabPriceBook)
                                        End If
                                    End If

                                    ' For example, cost 400 plus cut-down 35 plus stain 60 plus no
                                    ' multi-point, minus dentil stain 20 and saddle stain 15,
                                    ' gives 460, sent as 460.00.
                                    PanelPrice = PanelPrice + CutDownPrice + SashStainPrice + MultiPointCost - DentilShelfStainPrice - SaddleStainPrice
                                    SlabPanelCost = FormatNumber(PanelPrice, 2)

                                    AddNewPartInstruction(PanelPart, "Price", SlabPanelCost)
                                    AddNewPartInstruction(PanelPart, "Cost", SlabPanelCost)
                                    AddNewPartInstruction(PanelPart, "EDI-C Price", SlabPanelCost)

                                    ''''''
                                    'set lead time

                                    SlabCmd = "SELECT AttrValue FROM Attributes WHERE "
                                    ' This query text is identical to the AttrValue query above.
                                    ' The lead time below reads field index 3 from the PanelValues
                                    ' split of that earlier query.
                                    SlabCmd = SlabCmd & "Attr1 like '%" & SqlText(SlabSashMaterial) & "::" & SqlText(SlabPanelGrain) & "%'"
                                    SlabCmd = SlabCmd & " AND Attr2 like '%" & SqlText(SlabPanelType) & "::" & SqlText(SlabNominalSizeWithoutPanelCost) & "%'"
                                    SlabCmd = SlabCmd & " AND Attr3 like '%" & SqlText(SlabPanelWithGlass) & "::" & SqlText(GlassSize) & "%::" & SqlText(SlabCasingSize) & "%'"
                                    SlabCmd = SlabCmd & " AND AttrValue like '%" & SqlText(SlabPanelStyle) & "::%'"
                                    SlabCmd = SlabCmd & " AND GroupID = 359"
                                    FillAttributeDataset(SlabCmd, SlabTable)

                                    Dim DoorSashLeadTime As String
                                    ' A missing field 3 sends lead time 0 unless a later rule
                                    ' replaces it.
                                    DoorSashLeadTime = "0"
                                    If UBound(PanelValues) >= 3 Then
                                        DoorSashLeadTime = PanelValues(3)
                                    End If

                                    ' A lead time of 3 becomes 20 when the lock needs multi-point
                                    ' prep on a panel marked not EDI-able.
                                    If (SO_LockType.Contains("Multi-Point") Or SO_LockType.Contains("Single Point") Or SO_LockType = "No Lock - Bore Options w/ 2 Point Flush Bolt") And Not EDIAbility AndAlso DoorSashLeadTime = "3" Then
                                        DoorSashLeadTime = "20"
                                    End If

                                    Dim VendorLeadTimeDays As Integer
                                    Dim LeadTimeGroup As QuestionGroup
                                    Dim LeadTimeQuestion As Question

                                    ' Starts at 0, so a missing or hidden vendor lead-time
                                    ' question makes custom styles fall back to 20.
                                    VendorLeadTimeDays = 0
                                    LeadTimeGroup = w.QuestionGroups.Item("Unit")
                                    If Not LeadTimeGroup Is Nothing Then
                                        LeadTimeQuestion = LeadTimeGroup.Questions.Item("Custom Pnl Style Milenix Vendor Quote LeadTime Days")
                                        If Not LeadTimeQuestion Is Nothing Then
                                            If LeadTimeQuestion.Visible Then
                                                ' CInt rounds halves to the nearest even number, so
                                                ' 12.5 days gives 12 and 13.5 gives 14.
                                                VendorLeadTimeDays = CInt(LeadTimeQuestion.CurrentFloatValue)
                                            End If
                                        End If
                                    End If

                                    ' Custom styles replace any earlier lead time with the vendor
                                    ' days when they are above zero, and with 20 otherwise.
                                    If SlabPanelStyle.Contains("Custom") Then
                                        If VendorLeadTimeDays > 0 Then
                                            DoorSashLeadTime = CStr(VendorLeadTimeDays)
                                        Else
                                            DoorSashLeadTime = "20"
                                        End If
                                    End If

                                    ' Staining adds a week to the two usual lead times: 3 becomes
                                    ' 10 and 20 becomes 27. Any other value is kept.
                                    If SashExt = "Stained" Or SashInt = "Stained" Then
                                        If DoorSashLeadTime = "3" Then
                                            DoorSashLeadTime = "10"
                                        ElseIf DoorSashLeadTime = "20" Then
                                            DoorSashLeadTime = "27"
                                        End If
                                    End If

                                    ' Checked after staining, so only an unstained 3 can become 4
                                    ' here.
                                    If SlabCallHeight = "Custom" Then
                                        If DoorSashLeadTime = "3" Then
                                            DoorSashLeadTime = "4"
                                        End If
                                    End If

                                    AddNewPartInstruction(PanelPart, "Purchased Leadtime", DoorSashLeadTime)
                                    AddNewPartInstruction(PanelPart, "Rush Purchased Leadtime", "1")

                                    ' CutDown is always sent. CutDownValue follows only for custom
                                    ' heights.
                                    AddNewPartInstruction(PanelPart, "EDI-C CutDown", SlabCutDown)

                                    If SlabCallHeight = "Custom" Then
                                        AddNewPartInstruction(PanelPart, "EDI-C CutDownValue", SlabCutDownValue)
                                    End If

                                ElseIf SO_SideLiteType = "Saddle" Then
                                    ' Saddle parts send glass and style codes with component
                                    ' GFRAME and take their price from field index 2 of AttrValue.
                                    AddNewPartInstruction(PanelPart, "EDI-C Glass", SlabGlass)
                                    AddNewPartInstruction(PanelPart, "EDI-C Texture", SlabTexture)
                                    AddNewPartInstruction(PanelPart, "EDI-C TFGrain", SlabTFGrain)
                                    AddNewPartInstruction(PanelPart, "EDI-C BlindOption", SlabBlindOption)
                                    AddNewPartInstruction(PanelPart, "EDI-C Blinds", SlabBlinds)
                                    AddNewPartInstruction(PanelPart, "EDI-C Caming", SlabCaming)
                                    AddNewPartInstruction(PanelPart, "EDI-C DoorSeries", SlabDoorSeries)
                                    AddNewPartInstruction(PanelPart, "EDI-C GlassOption", SlabGlassOption)
                                    AddNewPartInstruction(PanelPart, "EDI-C GrilleColor", SlabGrilleColor)
                                    AddNewPartInstruction(PanelPart, "EDI-C GrilleOption", SlabGrilleOption)
                                    AddNewPartInstruction(PanelPart, "EDI-C Height", WSC_Height)
                                    AddNewPartInstruction(PanelPart, "EDI-C Hinging", SlabHangingType)
                                    AddNewPartInstruction(PanelPart, "EDI-C SlabPreFinish", SlabPreFinish)
                                    AddNewPartInstruction(PanelPart, "EDI-C Style", SlabStyle)
                                    If SlabPanelStyle.Contains("Custom") Then
                                        AddNewPartInstruction(PanelPart, "EDI-C CustomPanelStyle", CustomPanelStyle)
                                    End If

                                    AddNewPartInstruction(PanelPart, "EDI-C VentOption", SlabVentOption)
                                    AddNewPartInstruction(PanelPart, "EDI-C Width", SlabWidth)
                                    AddNewPartInstruction(PanelPart, "EDI-C DC_SlabComponent", "GFRAME")
                                    AddNewPartInstruction(PanelPart, "EDI-C DC_ComponentType", "SLAB")

                                    AddNewPartInstruction(PanelPart, "EDI-C DoorPreFinishExt_PreFinishType", SO_PreFinishExtSlab)
                                    AddNewPartInstruction(PanelPart, "EDI-C DoorPreFinishInt_PreFinishType", SO_PreFinishIntSlab)

                                    ' Same AttrValue query as the panel branch. Here field index 2
                                    ' is the saddle price.
                                    SlabCmd = "SELECT AttrValue FROM Attributes WHERE "
                                    SlabCmd = SlabCmd & "Attr1 like '%" & SqlText(SlabSashMaterial) & "::" & SqlText(SlabPanelGrain) & "%'"
                                    SlabCmd = SlabCmd & " AND Attr2 like '%" & SqlText(SlabPanelType) & "::" & SqlText(SlabNominalSizeWithoutPanelCost) & "%'"
                                    SlabCmd = SlabCmd & " AND Attr3 like '%" & SqlText(SlabPanelWithGlass) & "::" & SqlText(GlassSize) & "%::" & SqlText(SlabCasingSize) & "%'"
                                    SlabCmd = SlabCmd & " AND AttrValue like '%" & SqlText(SlabPanelStyle) & "::%'"
                                    SlabCmd = SlabCmd & " AND GroupID = 359"

                                    Dim SaddleAttrValue As String
                                    Dim SaddleValues() As String
                                    Dim SaddlePrice As String
                                    Dim SaddleCost As Single
                                    Dim SaddleStainCost As Single
                                    Dim SaddleLeadTime As String

                                    SaddleAttrValue = ""
                                    FillAttributeDataset(SlabCmd, SlabTable)
                                    For Each SlabRow In SlabTable.Rows
                                        SaddleAttrValue = SlabRow.Item("AttrValue").ToString
                                    Next
                                    SaddleValues = Split(SaddleAttrValue, "::")

                                    SaddlePrice = "0"
                                    ' Price 0 is used when the row or the field is missing.
                                    If UBound(SaddleValues) >= 2 Then
                                        SaddlePrice = SaddleValues(2)
                                    End If
                                    SaddleCost = CommonConstants.Frac2Num(SaddlePrice)

                                    ' Either side stained adds the saddle stain price to the
                                    ' saddle itself.
                                    If SashExt = "Stained" Or SashInt = "Stained" Then
                                        SaddleStainCost = w.LookupPricingAttr("Saddle Stain", "637", "-", "-", SlabPriceBook)
                                        SaddleCost += SaddleStainCost
                                    End If
                                    ' Rounds up to the next cent, so 87.123 becomes 87.13, before
                                    ' formatting to two decimals.
                                    SaddleCost = GeneralMath.Round(SaddleCost, 0.01F, GeneralMath.RoundDirection.Up)
                                    SaddlePrice = FormatNumber(SaddleCost, 2)

                                    AddNewPartInstruction(PanelPart, "Price", SaddlePrice)
                                    AddNewPartInstruction(PanelPart, "Cost", SaddlePrice)
                                    AddNewPartInstruction(PanelPart, "EDI-C Price", SaddlePrice)

                                    ' Staining sets 10 and a custom style then overrides with 20.
                                    ' A custom height raises only an unchanged 3 to 4.
                                    SaddleLeadTime = "3"
                                    If SashExt = "Stained" Or SashInt = "Stained" Then
                                        SaddleLeadTime = "10"
                                    End If
                                    If SlabPanelStyle.Contains("Custom") Then
                                        SaddleLeadTime = "20"
                                    End If
                                    If SlabCallHeight = "Custom" Then
                                        If SaddleLeadTime = "3" Then
                                            SaddleLeadTime = "4"
                                        End If
                                    End If

                                    AddNewPartInstruction(PanelPart, "Purchased Leadtime", SaddleLeadTime)
                                    AddNewPartInstruction(PanelPart, "Rush Purchased Leadtime", "1")

                                ElseIf SO_SideLiteType = "DentilShelf" Then
                                    ' Dentil shelf parts send only texture, grain, component
                                    ' DENTIL, prefinish and a fixed SIDE unit type.
                                    AddNewPartInstruction(PanelPart, "EDI-C Texture", SlabTexture)
                                    AddNewPartInstruction(PanelPart, "EDI-C TFGrain", SlabTFGrain)
                                    AddNewPartInstruction(PanelPart, "EDI-C DC_ComponentType", "DENTIL")
                                    AddNewPartInstruction(PanelPart, "EDI-C DentilPreFinish", DentilPreFinish)
                                    AddNewPartInstruction(PanelPart, "EDI-C ExtUnitType", "SIDE")

                                    Dim DentilShelfPrice As Single
                                    Dim DentilAttrValue As String
                                    Dim DentilValues() As String
                                    Dim DentilLeadTime As String

                                    DentilShelfPrice = 0
                                    ' Craftsman panels use the fir shelf price and all other types
                                    ' use the standard shelf price. An exterior stain adds its own
                                    ' price.
                                    If SlabPanelType = "Craftsman" Then
                                        DentilShelfPrice = w.LookupPricingAttr("Dentil Shelf Fir", "637", "-", "-", SlabPriceBook)
                                    Else
                                        DentilShelfPrice = w.LookupPricingAttr("Dentil Shelf", "637", "-", "-", SlabPriceBook)
                                    End If
                                    If SashExt = "Stained" Then
                                        DentilShelfPrice += w.LookupPricingAttr("Dentil Shelf Stain", "637", "-", "-", SlabPriceBook)
                                    End If

                                    ' The Single total is passed unformatted, unlike the other
                                    ' branches' two-decimal text.
                                    AddNewPartInstruction(PanelPart, "Price", DentilShelfPrice)
                                    AddNewPartInstruction(PanelPart, "Cost", DentilShelfPrice)
                                    AddNewPartInstruction(PanelPart, "EDI-C Price", DentilShelfPrice)

                                    ' Same AttrValue query again. Here only field index 3, the
                                    ' lead time, is read.
                                    SlabCmd = "SELECT AttrValue FROM Attributes WHERE "
                                    SlabCmd = SlabCmd & "Attr1 like '%" & SqlText(SlabSashMaterial) & "::" & SqlText(SlabPanelGrain) & "%'"
                                    SlabCmd = SlabCmd & " AND Attr2 like '%" & SqlText(SlabPanelType) & "::" & SqlText(SlabNominalSizeWithoutPanelCost) & "%'"
                                    SlabCmd = SlabCmd & " AND Attr3 like '%" & SqlText(SlabPanelWithGlass) & "::" & SqlText(GlassSize) & "%::" & SqlText(SlabCasingSize) & "%'"
                                    SlabCmd = SlabCmd & " AND AttrValue like '%" & SqlText(SlabPanelStyle) & "::%'"
                                    SlabCmd = SlabCmd & " AND GroupID = 359"

                                    DentilAttrValue = ""
                                    FillAttributeDataset(SlabCmd, SlabTable)
                                    For Each SlabRow In SlabTable.Rows
                                        DentilAttrValue = SlabRow.Item("AttrValue").ToString
                                    Next
                                    DentilValues = Split(DentilAttrValue, "::")

                                    DentilLeadTime = "0"
                                    If UBound(DentilValues) >= 3 Then
                                        DentilLeadTime = DentilValues(3)
                                    End If
                                    ' A custom style forces 20, and staining then raises it to 27.
                                    If SlabPanelStyle.Contains("Custom") Then
                                        DentilLeadTime = "20"
                                    End If
                                    If SashExt = "Stained" Or SashInt = "Stained" Then
                                        If DentilLeadTime = "3" Then
                                            DentilLeadTime = "10"
                                        ElseIf DentilLeadTime = "20" Then
                                            DentilLeadTime = "27"
                                        End If
                                    End If
                                    If SlabCallHeight = "Custom" Then
                                        If DentilLeadTime = "3" Then
                                            DentilLeadTime = "4"
                                        End If
                                    End If

                                    AddNewPartInstruction(PanelPart, "Purchased Leadtime", DentilLeadTime)
                                    AddNewPartInstruction(PanelPart, "Rush Purchased Leadtime", "1")
                                End If

                                ' Each component gets the same two special-order helpers as the
                                ' door unit after its instructions are added, with the child bill
                                ' passed in place of the parent bill.
                                If PanelPart.SpecialOrder = True Then
                                    AddBradedorSupplyInstructionsFromEDIInfo(w, PanelPart)

                                    LibraryObject.RunPKLibraryClassFunction(1029, "BillOfMaterials_Routings_AssemblyInstructions", "AddPurchaseDescriptionInstructionFromDataTableToSpecialOrderPart", New Object() {Common, w, PanelBom, PanelPart})
                                End If
                            End If
                        Next
                    End If
                Next

            Next

        Next

    End Sub
#End Region

End Class
