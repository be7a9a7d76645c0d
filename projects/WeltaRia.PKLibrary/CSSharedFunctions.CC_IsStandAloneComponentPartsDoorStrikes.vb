' Decides whether a window in a configured order is a stand-alone component part of a given kind,
' or which sub-unit choice its unit targets, and returns True or False. Most part checks first
' look for a substring in the name of the passed window's parent windowset. If that fails, they
' climb ParentWindow links to the topmost window and read back-end values of its "Unit" questions
' through GetQuestionCurrentBackEndValue. Which question decides depends on
' CC_IsComponentPartsService or CC_IsFieldService for that topmost window, so one literal can be
' compared against different questions. CC_IsStandAloneComponentParts and
' CC_IsStandAloneConfiguredHardwareParts combine the single-part checks, and a Nothing window
' gives False in every function here.
Imports WeltaRia.VSAPKLibrary
Imports WeltaRia.Plugin
Imports WeltaRia.CommonLibrary.CollectionLibrary
Partial Public Class CSSharedFunctions
    Inherits VSAPKLibrary

#Region "C&C Sub unit Functions"

#Region "Stand Alone - Component Parts"
    ''' <summary>
    ''' Returns True on any of three routes: the windowset name contains "Door Strikes"; a
    ''' component-parts service order has Replacement Item "Parts" with Replacement Component Part
    ''' Type "Door Strikes"; or Unit Type is "Parts" and either part-type question says "Door
    ''' Strikes". For example, a non-service root with Unit Type "Parts", an empty Replacement
    ''' Component Part Type and Component Part Type "Door Strikes" passes by the third route.
    ''' </summary>
    Public Shared Function CC_IsStandAloneComponentPartsDoorStrikes(ByVal oWindow As Window) As Boolean
        '
        If oWindow IsNot Nothing Then
            If oWindow.ParentWindowset IsNot Nothing Then
                ' String.Contains is a case-sensitive substring test, so any windowset name
                ' holding "Door Strikes" qualifies without reading any question. This looks at the
                ' passed window's own windowset, not the root's.
                If oWindow.ParentWindowset.Name.Contains("Door Strikes") Then Return True
            End If
            Dim oParentWindow As Window = oWindow
            Dim UnitType As String
            Dim SubUnitType As String
            Dim ReplacementItem As String
            Dim ComponentPartType As String
            ' Climbs to the topmost ancestor and reads the Unit questions there, so a nested child
            ' window is judged by the same answers as its root. A window with no parent is its own
            ' root.
            While oParentWindow.ParentWindow IsNot Nothing
                oParentWindow = oParentWindow.ParentWindow
            End While
            ' All four values are fetched before any test runs, including those that the branch
            ' taken below does not use.
            UnitType = GetQuestionCurrentBackEndValue(oParentWindow, "Unit", "Unit Type", True, "")
            ReplacementItem = GetQuestionCurrentBackEndValue(oParentWindow, "Unit", "Replacement Item", True, "")
            SubUnitType = GetQuestionCurrentBackEndValue(oParentWindow, "Unit", "Replacement Component Part Type", True, "")
            ComponentPartType = GetQuestionCurrentBackEndValue(oParentWindow, "Unit", "Component Part Type", True, "")
            ' In this service route, Replacement Item must also be "Parts". A service order with
            ' another Replacement Item fails here but can still pass the Unit Type test below,
            ' because that test does not depend on the service flag.
            If CC_IsComponentPartsService(oParentWindow) Then
                If ReplacementItem = "Parts" And SubUnitType = "Door Strikes" Then
                    Return True
                End If
            End If
            If UnitType = "Parts" Then
                ' Either question may carry the part type, so a unit whose Component Part Type is
                ' "Door Strikes" passes even when Replacement Component Part Type is empty.
                If SubUnitType = "Door Strikes" Or ComponentPartType = "Door Strikes" Then
                    Return True
                End If
            End If
            '
        End If
        '
        Return False
        '
    End Function

    '3/30/15
    Public Shared Function CC_IsStandAloneComponentPartsDoorLockingHardware(ByVal oWindow As Window) As Boolean
        '
        If oWindow IsNot Nothing Then
            ' Both names are tested because neither contains the other: "Door Locking Hardware"
            ' does not hold the substring "Door Hardware", so each spelling needs its own Contains
            ' call.
            If oWindow.ParentWindowset IsNot Nothing Then
                If oWindow.ParentWindowset.Name.Contains("Door Locking Hardware") Or oWindow.ParentWindowset.Name.Contains("Door Hardware") Then Return True
            End If
            Dim oParentWindow As Window = oWindow
            Dim UnitType As String
            Dim SubUnitType As String
            Dim ReplacementItem As String
            Dim ComponentPartType As String
            While oParentWindow.ParentWindow IsNot Nothing
                oParentWindow = oParentWindow.ParentWindow
            End While
            UnitType = GetQuestionCurrentBackEndValue(oParentWindow, "Unit", "Unit Type", True, "")
            ReplacementItem = GetQuestionCurrentBackEndValue(oParentWindow, "Unit", "Replacement Item", True, "")
            SubUnitType = GetQuestionCurrentBackEndValue(oParentWindow, "Unit", "Replacement Component Part Type", True, "")
            ComponentPartType = GetQuestionCurrentBackEndValue(oParentWindow, "Unit", "Component Part Type", True, "")
            If CC_IsComponentPartsService(oParentWindow) Then
                ' The parentheses matter because VB's And binds tighter than Or. Without them,
                ' Replacement Component Part Type "Door Hardware" alone would return True whatever
                ' Replacement Item holds.
                If ReplacementItem = "Parts" And (SubUnitType = "Door Locking Hardware" Or SubUnitType = "Door Hardware") Then
                    Return True
                End If
            End If
            If UnitType = "Parts" Then
                ' Accepts any of four pairings: either question with either spelling. Unit Type
                ' must still be "Parts".
                If SubUnitType = "Door Locking Hardware" Or SubUnitType = "Door Hardware" Or ComponentPartType = "Door Locking Hardware" Or ComponentPartType = "Door Hardware" Then
                    Return True
                End If
            End If
            '
        End If
        '
        Return False
        '
    End Function

    '3/30/15
    Public Shared Function CC_IsStandAloneComponentPartsWindowOperatingHardware(ByVal oWindow As Window) As Boolean
        '
        If oWindow IsNot Nothing Then
            If oWindow.ParentWindowset IsNot Nothing Then
                ' The windowset name tested here is "Window Operating/Locking Hardware", while the
                ' question values below are compared with "Window Operating Hardware". A change to
                ' one string does not carry over to the other.
                If oWindow.ParentWindowset.Name.Contains("Window Operating/Locking Hardware") Then Return True
            End If
            Dim oParentWindow As Window = oWindow
            Dim UnitType As String
            Dim SubUnitType As String
            Dim ReplacementItem As String
            Dim ComponentPartType As String
            While oParentWindow.ParentWindow IsNot Nothing
                oParentWindow = oParentWindow.ParentWindow
            End While
            UnitType = GetQuestionCurrentBackEndValue(oParentWindow, "Unit", "Unit Type", True, "")
            ReplacementItem = GetQuestionCurrentBackEndValue(oParentWindow, "Unit", "Replacement Item", True, "")
            SubUnitType = GetQuestionCurrentBackEndValue(oParentWindow, "Unit", "Replacement Component Part Type", True, "")
            ComponentPartType = GetQuestionCurrentBackEndValue(oParentWindow, "Unit", "Component Part Type", True, "")
            If CC_IsComponentPartsService(oParentWindow) Then
                If ReplacementItem = "Parts" And SubUnitType = "Window Operating Hardware" Then
                    Return True
                End If
            End If
            If UnitType = "Parts" Then
                If SubUnitType = "Window Operating Hardware" Or ComponentPartType = "Window Operating Hardware" Then
                    Return True
                End If
            End If
            '
        End If
        '
        Return False
        '
    End Function

    ''' <summary>
    ''' Only the windowset name decides here. No question is read and the window tree is not
    ''' climbed, so an Astragal chosen only through Unit questions gives False.
    ''' </summary>
    Public Shared Function CC_IsStandAloneComponentPartsAstragal(ByVal oWindow As Window) As Boolean
        '
        If oWindow IsNot Nothing Then
            If oWindow.ParentWindowset IsNot Nothing Then
                If oWindow.ParentWindowset.Name.Contains("Astragal") Then Return True
            End If
            '
        End If
        '
        Return False
        '
    End Function

    ''' <summary>
    ''' Unlike the door checks, the question route is gated on CC_IsFieldService, not
    ''' CC_IsComponentPartsService, and there is no Unit Type route. A non-field-service order is
    ''' recognised only through its windowset name.
    ''' </summary>
    Public Shared Function CC_IsStandAloneComponentPartsGlass(ByVal oWindow As Window) As Boolean
        '
        If oWindow IsNot Nothing Then
            If oWindow.ParentWindowset IsNot Nothing Then
                ' This is a substring match, so every windowset whose name includes "Glass"
                ' anywhere returns True here.
                If oWindow.ParentWindowset.Name.Contains("Glass") Then Return True
            End If
            Dim oParentWindow As Window = oWindow
            Dim ReplacementItem As String
            Dim SubUnitType As String
            While oParentWindow.ParentWindow IsNot Nothing
                oParentWindow = oParentWindow.ParentWindow
            End While
            ReplacementItem = GetQuestionCurrentBackEndValue(oParentWindow, "Unit", "Replacement Item", True, "")
            SubUnitType = GetQuestionCurrentBackEndValue(oParentWindow, "Unit", "Replacement Component Part Type", True, "")
            ' Replacement Item and Replacement Component Part Type are read before this gate, but
            ' they affect the result only when CC_IsFieldService is True.
            If CC_IsFieldService(oParentWindow) Then
                If ReplacementItem = "Parts" And SubUnitType = "Glass" Then
                    Return True
                End If
            End If
            '
        End If
        '
        Return False
        '
    End Function

    ''' <summary>
    ''' Follows the same two-step pattern as the Glass check: a windowset substring "Screen", then
    ''' field service with Replacement Item "Parts" and part type "Screen".
    ''' </summary>
    Public Shared Function CC_IsStandAloneComponentPartsScreen(ByVal oWindow As Window) As Boolean
        '
        If oWindow IsNot Nothing Then
            If oWindow.ParentWindowset IsNot Nothing Then
                If oWindow.ParentWindowset.Name.Contains("Screen") Then Return True
            End If
            Dim oParentWindow As Window = oWindow
            Dim ReplacementItem As String
            Dim SubUnitType As String
            While oParentWindow.ParentWindow IsNot Nothing
                oParentWindow = oParentWindow.ParentWindow
            End While
            ReplacementItem = GetQuestionCurrentBackEndValue(oParentWindow, "Unit", "Replacement Item", True, "")
            SubUnitType = GetQuestionCurrentBackEndValue(oParentWindow, "Unit", "Replacement Component Part Type", True, "")
            If CC_IsFieldService(oParentWindow) Then
                If ReplacementItem = "Parts" And SubUnitType = "Screen" Then
                    Return True
                End If
            End If
            '
        End If
        '
        Return False
        '
    End Function

    Public Shared Function CC_IsStandAloneComponentPartsPanelInsert(ByVal oWindow As Window) As Boolean
        '
        If oWindow IsNot Nothing Then
            ' The windowset is taken from the window that GetParentWindow returns for
            ' SubUnitTypes.None, not from oWindow itself. No Unit question is read, so only the
            ' windowset name can make this True.
            Dim ParentWindow As AWindow = GetParentWindow(oWindow, SubUnitTypes.None)
            If ParentWindow.ParentWindowset IsNot Nothing Then
                If ParentWindow.ParentWindowset.Name.Contains("Panel Insert") Then Return True
            End If
            '
        End If
        '
        Return False
        '
    End Function

    ''' <summary>
    ''' Follows the Glass pattern with the literal "Aluminum Extrusion", used both as the windowset
    ''' substring and as the exact part-type value.
    ''' </summary>
    Public Shared Function CC_IsStandAloneComponentPartsAluminumExtrusion(ByVal oWindow As Window) As Boolean
        '
        If oWindow IsNot Nothing Then
            If oWindow.ParentWindowset IsNot Nothing Then
                If oWindow.ParentWindowset.Name.Contains("Aluminum Extrusion") Then Return True
            End If
            Dim oParentWindow As Window = oWindow
            Dim ReplacementItem As String
            Dim SubUnitType As String
            While oParentWindow.ParentWindow IsNot Nothing
                oParentWindow = oParentWindow.ParentWindow
            End While
            ReplacementItem = GetQuestionCurrentBackEndValue(oParentWindow, "Unit", "Replacement Item", True, "")
            SubUnitType = GetQuestionCurrentBackEndValue(oParentWindow, "Unit", "Replacement Component Part Type", True, "")
            If CC_IsFieldService(oParentWindow) Then
                If ReplacementItem = "Parts" And SubUnitType = "Aluminum Extrusion" Then
                    Return True
                End If
            End If
            '
        End If
        '
        Return False
        '
    End Function

    ''' <summary>
    ''' Follows the Glass pattern with "Vinyl Extrusion". A windowset named for aluminum fails here,
    ''' because the substring must match in full.
    ''' </summary>
    Public Shared Function CC_IsStandAloneComponentPartsVinylExtrusion(ByVal oWindow As Window) As Boolean
        '
        If oWindow IsNot Nothing Then
            If oWindow.ParentWindowset IsNot Nothing Then
                If oWindow.ParentWindowset.Name.Contains("Vinyl Extrusion") Then Return True
            End If
            Dim oParentWindow As Window = oWindow
            Dim ReplacementItem As String
            Dim SubUnitType As String
            While oParentWindow.ParentWindow IsNot Nothing
                oParentWindow = oParentWindow.ParentWindow
            End While
            ReplacementItem = GetQuestionCurrentBackEndValue(oParentWindow, "Unit", "Replacement Item", True, "")
            SubUnitType = GetQuestionCurrentBackEndValue(oParentWindow, "Unit", "Replacement Component Part Type", True, "")
            If CC_IsFieldService(oParentWindow) Then
                If ReplacementItem = "Parts" And SubUnitType = "Vinyl Extrusion" Then
                    Return True
                End If
            End If
            '
        End If
        '
        Return False
        '
    End Function

    ''' <summary>
    ''' Reads a different question depending on the order type. A field-service order needs
    ''' Replacement Item "Component Part Kit", and any other order needs Unit Type "Component Part
    ''' Kit".
    ''' </summary>
    Public Shared Function CC_IsComponentPartKit(ByVal oWindow As Window) As Boolean
        '
        If oWindow IsNot Nothing Then
            Dim oParentWindow As Window = oWindow
            Dim ReplacementItem As String
            Dim UnitType As String
            While oParentWindow.ParentWindow IsNot Nothing
                oParentWindow = oParentWindow.ParentWindow
            End While
            ' Unit Type is always fetched, but Replacement Item is fetched only inside the
            ' field-service branch. In a field-service order, a Unit Type of "Component Part Kit"
            ' therefore gives False.
            UnitType = GetQuestionCurrentBackEndValue(oParentWindow, "Unit", "Unit Type", True, "")
            If CC_IsFieldService(oParentWindow) Then
                ReplacementItem = GetQuestionCurrentBackEndValue(oParentWindow, "Unit", "Replacement Item", True, "")
                If ReplacementItem = "Component Part Kit" Then
                    Return True
                End If
            Else
                If UnitType = "Component Part Kit" Then
                    Return True
                End If
            End If
            '
        End If
        '
        Return False
        '
    End Function

    ''' <summary>
    ''' True when the root qualifies as a stand-alone component part but this window's own
    ''' SeriesName is not "Parts". The root is passed on, so the windowset-name checks inside look
    ''' at the root's windowset rather than this window's.
    ''' </summary>
    Public Shared Function CC_IsComponentPartsFromUnit(ByVal oWindow As Window) As Boolean
        '
        If oWindow IsNot Nothing Then
            Dim oParentWindow As Window = oWindow
            While oParentWindow.ParentWindow IsNot Nothing
                oParentWindow = oParentWindow.ParentWindow
            End While
            ' VB's And evaluates both sides, so SeriesName is read even when the root does not
            ' qualify.
            If CC_IsStandAloneComponentParts(oParentWindow) And oWindow.SeriesName.ToString <> "Parts" Then
                Return True
            End If
            '
        End If
        '
        Return False
        '
    End Function

    ''' <summary>
    ''' Returns True at the first check that matches. Later checks, and their question lookups, are
    ''' skipped. The result is the same in any order, so order affects only how many lookups run.
    ''' </summary>
    Public Shared Function CC_IsStandAloneComponentParts(ByVal oWindow As Window) As Boolean
        '
        If oWindow IsNot Nothing Then
            If CC_IsStandAloneComponentPartsCoilStock(oWindow) Then Return True
            If CC_IsStandAloneComponentPartsClips(oWindow) Then Return True
            If CC_IsStandAloneComponentPartsScrews(oWindow) Then Return True
            If CC_IsStandAloneComponentPartsSilicone(oWindow) Then Return True
            If CC_IsStandAloneComponentPartsSealants(oWindow) Then Return True
            If CC_IsStandAloneComponentPartsHinges(oWindow) Then Return True
            If CC_IsStandAloneComponentPartsDoorHandleSets(oWindow) Then Return True
            If CC_IsStandAloneComponentPartsWindowWeatherstrip(oWindow) Then Return True
            If CC_IsStandAloneComponentPartsDoorWeatherstrip(oWindow) Then Return True
            If CC_IsStandAloneComponentPartsDoorHinges(oWindow) Then Return True
            If CC_IsStandAloneComponentPartsDoorStrikes(oWindow) Then Return True
            If CC_IsStandAloneComponentPartsStain(oWindow) Then Return True
            If CC_IsStandAloneComponentPartsWoodPart(oWindow) Then Return True
            If CC_IsStandAloneComponentPartsWindowOpHrdw(oWindow) Then Return True
            If CC_IsStandAloneComponentPartsDoorLockingHardware(oWindow) Then Return True
            If CC_IsStandAloneComponentPartsWindowOperatingHardware(oWindow) Then Return True
            If CC_IsStandAloneComponentPartsWstp(oWindow) Then Return True
            If CC_IsStandAloneComponentPartsGlass(oWindow) Then Return True
            If CC_IsStandAloneComponentPartsPanelInsert(oWindow) Then Return True
            If CC_IsStandAloneComponentPartsScreen(oWindow) Then Return True
            If CC_IsStandAloneComponentPartsAluminumExtrusion(oWindow) Then Return True
            If CC_IsStandAloneComponentPartsVinylExtrusion(oWindow) Then Return True
            '
        End If
        '
        Return False
        '
    End Function
    ''' <summary>
    ''' Covers a narrower set than CC_IsStandAloneComponentParts: handle sets, weatherstrip, door
    ''' hinges, strikes, locking and operating hardware, sealants and
    ''' CC_IsStandAloneComponentPartsPaintStain. Glass, screen, extrusions, astragal and panel
    ''' inserts are not included.
    ''' </summary>
    Public Shared Function CC_IsStandAloneConfiguredHardwareParts(ByVal oWindow As Window) As Boolean
        '
        If oWindow IsNot Nothing Then
            ' Or, unlike OrElse, evaluates every operand, so all nine checks run and read their
            ' questions even after one is True.
            If CC_IsStandAloneComponentPartsDoorHandleSets(oWindow) Or _
            CC_IsStandAloneComponentPartsWindowWeatherstrip(oWindow) Or _
            CC_IsStandAloneComponentPartsDoorWeatherstrip(oWindow) Or _
            CC_IsStandAloneComponentPartsDoorHinges(oWindow) Or _
            CC_IsStandAloneComponentPartsDoorStrikes(oWindow) Or _
            CC_IsStandAloneComponentPartsDoorLockingHardware(oWindow) Or _
            CC_IsStandAloneComponentPartsWindowOperatingHardware(oWindow) Or _
            CC_IsStandAloneComponentPartsSealants(oWindow) Or _
            CC_IsStandAloneComponentPartsPaintStain(oWindow) Then Return True
        End If
        '
        Return False
        '
    End Function
#End Region

#Region "Stand Alone - Field Service"
    ''' <summary>
    ''' The sub-unit checks share one pattern. For the root, Sub Unit Type is read, and the For
    ''' Which Sub Unit question is also read if the order is field service. Exactly one of these two
    ''' is compared with the literal.
    ''' </summary>
    Public Shared Function CC_IsSUCompleteCombination(ByVal oWindow As Window) As Boolean
        '
        If oWindow IsNot Nothing Then
            Dim oParentWindow As Window = oWindow
            Dim ForWhichSubUnit As String
            Dim SubUnitType As String
            While oParentWindow.ParentWindow IsNot Nothing
                oParentWindow = oParentWindow.ParentWindow
            End While
            SubUnitType = GetQuestionCurrentBackEndValue(oParentWindow, "Unit", "Sub Unit Type", True, "")
            ' A field-service order is judged only by For Which Sub Unit. If its Sub Unit Type
            ' says "Complete Combination" but For Which Sub Unit says something else, the result
            ' is False.
            If CC_IsFieldService(oParentWindow) Then
                ForWhichSubUnit = GetQuestionCurrentBackEndValue(oParentWindow, "Unit", "For Which Sub Unit", True, "")
                If ForWhichSubUnit = "Complete Combination" Then
                    Return True
                End If
            Else
                If SubUnitType = "Complete Combination" Then
                    Return True
                End If
            End If
            '
        End If
        '
        Return False
        '
    End Function

    ''' <summary>
    ''' Same pattern as above, with the exact value "Combination Frame Only" in whichever question
    ''' applies.
    ''' </summary>
    Public Shared Function CC_IsSUCombinationFrameOnly(ByVal oWindow As Window) As Boolean
        '
        If oWindow IsNot Nothing Then
            Dim oParentWindow As Window = oWindow
            Dim ForWhichSubUnit As String
            Dim SubUnitType As String
            While oParentWindow.ParentWindow IsNot Nothing
                oParentWindow = oParentWindow.ParentWindow
            End While
            SubUnitType = GetQuestionCurrentBackEndValue(oParentWindow, "Unit", "Sub Unit Type", True, "")
            If CC_IsFieldService(oParentWindow) Then
                ForWhichSubUnit = GetQuestionCurrentBackEndValue(oParentWindow, "Unit", "For Which Sub Unit", True, "")
                If ForWhichSubUnit = "Combination Frame Only" Then
                    Return True
                End If
            Else
                If SubUnitType = "Combination Frame Only" Then
                    Return True
                End If
            End If
            '
        End If
        '
        Return False
        '
    End Function

    ''' <summary>
    ''' Whole-string equality, not Contains, so "All" does not match "All Glass Inserts" or "All w/
    ''' Balances". Each of those has its own check.
    ''' </summary>
    Public Shared Function CC_IsSUAll(ByVal oWindow As Window) As Boolean
        '
        If oWindow IsNot Nothing Then
            Dim oParentWindow As Window = oWindow
            Dim ForWhichSubUnit As String
            Dim SubUnitType As String
            While oParentWindow.ParentWindow IsNot Nothing
                oParentWindow = oParentWindow.ParentWindow
            End While
            SubUnitType = GetQuestionCurrentBackEndValue(oParentWindow, "Unit", "Sub Unit Type", True, "")
            If CC_IsFieldService(oParentWindow) Then
                ForWhichSubUnit = GetQuestionCurrentBackEndValue(oParentWindow, "Unit", "For Which Sub Unit", True, "")
                If ForWhichSubUnit = "All" Then
                    Return True
                End If
            Else
                If SubUnitType = "All" Then
                    Return True
                End If
            End If
            '
        End If
        '
        Return False
        '
    End Function

    ''' <summary>
    ''' Matches "All Glass Inserts" exactly. A value of plain "All" is left to CC_IsSUAll.
    ''' </summary>
    Public Shared Function CC_IsSUAllGlassInserts(ByVal oWindow As Window) As Boolean
        '
        If oWindow IsNot Nothing Then
            Dim oParentWindow As Window = oWindow
            Dim ForWhichSubUnit As String
            Dim SubUnitType As String
            While oParentWindow.ParentWindow IsNot Nothing
                oParentWindow = oParentWindow.ParentWindow
            End While
            SubUnitType = GetQuestionCurrentBackEndValue(oParentWindow, "Unit", "Sub Unit Type", True, "")
            If CC_IsFieldService(oParentWindow) Then
                ForWhichSubUnit = GetQuestionCurrentBackEndValue(oParentWindow, "Unit", "For Which Sub Unit", True, "")
                If ForWhichSubUnit = "All Glass Inserts" Then
                    Return True
                End If
            Else
                If SubUnitType = "All Glass Inserts" Then
                    Return True
                End If
            End If
            '
        End If
        '
        Return False
        '
    End Function

    '10/14/15
    Public Shared Function CC_IsSUAllwithBalances(ByVal oWindow As Window) As Boolean
        '
        If oWindow IsNot Nothing Then
            ' Compares with "All w/ Balances", including the slash and spacing exactly as written.
            ' "All with Balances" would not match.
            Dim oParentWindow As Window = oWindow
            Dim ForWhichSubUnit As String
            Dim SubUnitType As String
            While oParentWindow.ParentWindow IsNot Nothing
                oParentWindow = oParentWindow.ParentWindow
            End While
            SubUnitType = GetQuestionCurrentBackEndValue(oParentWindow, "Unit", "Sub Unit Type", True, "")
            If CC_IsFieldService(oParentWindow) Then
                ForWhichSubUnit = GetQuestionCurrentBackEndValue(oParentWindow, "Unit", "For Which Sub Unit", True, "")
                If ForWhichSubUnit = "All w/ Balances" Then
                    Return True
                End If
            Else
                If SubUnitType = "All w/ Balances" Then
                    Return True
                End If
            End If
            '
        End If
        '
        Return False
        '
    End Function

    '10/14/15
    Public Shared Function CC_IsSUAllwithoutBalances(ByVal oWindow As Window) As Boolean
        '
        If oWindow IsNot Nothing Then
            ' The literal "All w/o Balances" differs from "All w/ Balances" only by the "o", so
            ' the two checks never both return True for the same answer.
            Dim oParentWindow As Window = oWindow
            Dim ForWhichSubUnit As String
            Dim SubUnitType As String
            While oParentWindow.ParentWindow IsNot Nothing
                oParentWindow = oParentWindow.ParentWindow
            End While
            SubUnitType = GetQuestionCurrentBackEndValue(oParentWindow, "Unit", "Sub Unit Type", True, "")
            If CC_IsFieldService(oParentWindow) Then
                ForWhichSubUnit = GetQuestionCurrentBackEndValue(oParentWindow, "Unit", "For Which Sub Unit", True, "")
                If ForWhichSubUnit = "All w/o Balances" Then
                    Return True
                End If
            Else
                If SubUnitType = "All w/o Balances" Then
                    Return True
                End If
            End If
            '
        End If
        '
        Return False
        '
    End Function

    ''' <summary>
    ''' Matches "Left &amp; Right" exactly. The Glass Inserts and Screen Inserts variants are
    ''' separate values, and each is handled by its own check below.
    ''' </summary>
    Public Shared Function CC_IsSULeftandRight(ByVal oWindow As Window) As Boolean
        '
        If oWindow IsNot Nothing Then
            Dim oParentWindow As Window = oWindow
            Dim ForWhichSubUnit As String
            Dim SubUnitType As String
            While oParentWindow.ParentWindow IsNot Nothing
                oParentWindow = oParentWindow.ParentWindow
            End While
            SubUnitType = GetQuestionCurrentBackEndValue(oParentWindow, "Unit", "Sub Unit Type", True, "")
            If CC_IsFieldService(oParentWindow) Then
                ForWhichSubUnit = GetQuestionCurrentBackEndValue(oParentWindow, "Unit", "For Which Sub Unit", True, "")
                If ForWhichSubUnit = "Left & Right" Then
                    Return True
                End If
            Else
                If SubUnitType = "Left & Right" Then
                    Return True
                End If
            End If
            '
        End If
        '
        Return False
        '
    End Function

    ''' <summary>
    ''' True only for "Left &amp; Right Glass Inserts". In a field-service order, the answer comes
    ''' from For Which Sub Unit. Otherwise it comes from Sub Unit Type.
    ''' </summary>
    Public Shared Function CC_IsSULeftandRightGlassInserts(ByVal oWindow As Window) As Boolean
        '
        If oWindow IsNot Nothing Then
            Dim oParentWindow As Window = oWindow
            Dim ForWhichSubUnit As String
            Dim SubUnitType As String
            While oParentWindow.ParentWindow IsNot Nothing
                oParentWindow = oParentWindow.ParentWindow
            End While
            SubUnitType = GetQuestionCurrentBackEndValue(oParentWindow, "Unit", "Sub Unit Type", True, "")
            If CC_IsFieldService(oParentWindow) Then
                ForWhichSubUnit = GetQuestionCurrentBackEndValue(oParentWindow, "Unit", "For Which Sub Unit", True, "")
                If ForWhichSubUnit = "Left & Right Glass Inserts" Then
                    Return True
                End If
            Else
                If SubUnitType = "Left & Right Glass Inserts" Then
                    Return True
                End If
            End If
            '
        End If
        '
        Return False
        '
    End Function

    ''' <summary>
    ''' Matches the screen variant "Left &amp; Right Screen Inserts" exactly, in whichever question
    ''' the order type selects.
    ''' </summary>
    Public Shared Function CC_IsSULeftandRightScreenInserts(ByVal oWindow As Window) As Boolean
        '
        If oWindow IsNot Nothing Then
            Dim oParentWindow As Window = oWindow
            Dim ForWhichSubUnit As String
            Dim SubUnitType As String
            While oParentWindow.ParentWindow IsNot Nothing
                oParentWindow = oParentWindow.ParentWindow
            End While
            SubUnitType = GetQuestionCurrentBackEndValue(oParentWindow, "Unit", "Sub Unit Type", True, "")
            If CC_IsFieldService(oParentWindow) Then
                ForWhichSubUnit = GetQuestionCurrentBackEndValue(oParentWindow, "Unit", "For Which Sub Unit", True, "")
                If ForWhichSubUnit = "Left & Right Screen Inserts" Then
                    Return True
                End If
            Else
                If SubUnitType = "Left & Right Screen Inserts" Then
                    Return True
                End If
            End If
            '
        End If
        '
        Return False
        '
    End Function

    ''' <summary>
    ''' Matches "Left &amp; Left Center" exactly, following the same rule for choosing the question
    ''' by order type.
    ''' </summary>
    Public Shared Function CC_IsSULeftandLeftCenter(ByVal oWindow As Window) As Boolean
        '
        If oWindow IsNot Nothing Then
            Dim oParentWindow As Window = oWindow
            Dim ForWhichSubUnit As String
            Dim SubUnitType As String
            While oParentWindow.ParentWindow IsNot Nothing
                oParentWindow = oParentWindow.ParentWindow
            End While
            SubUnitType = GetQuestionCurrentBackEndValue(oParentWindow, "Unit", "Sub Unit Type", True, "")
            If CC_IsFieldService(oParentWindow) Then
                ForWhichSubUnit = GetQuestionCurrentBackEndValue(oParentWindow, "Unit", "For Which Sub Unit", True, "")
                If ForWhichSubUnit = "Left & Left Center" Then
                    Return True
                End If
            Else
                If SubUnitType = "Left & Left Center" Then
                    Return True
                End If
            End If
            '
        End If
        '
        Return False
        '
    End Function


#End Region

#End Region

End Class
