Option Strict Off
Imports System.Drawing.Printing
Imports ZALDETIA.Foundation.Utilities
Imports WeltaRia.Data
Imports VB = Microsoft.VisualBasic
Imports System.Math
Imports ZALDETIA.Services.AccessDataServices
Imports System.Linq
Imports ZALDETIA.ControlLibrary
Imports TormeVex
Imports ZALDETIA.DataAccessInterface
Imports WeltaRia.RenderControl

Partial Public Class WindowsetInitialSetup
    Inherits GeneratedScript_Defaulting

#Region "IWindowsetInitialSetup Members"

    ''' <summary>
    ''' The IDs collected in dontRemove are the ones taken out of wsImages; any image whose ID is
    ''' never added stays in the menu. The base class then receives the already filtered list.
    ''' </summary>
    Public Overrides Function ModifyWindowSetImagesList(ByVal wsImages As WeltaRia.Data.WindowSetImagesList, ByVal LowerWSID As Integer) As WeltaRia.Data.WindowSetImagesList
        '---------------------------------------------------------------------------------------------
        'PURPOSE:       Remove the windowsets from the menu per the custom requirements.
        '---------------------------------------------------------------------------------------------
        Dim removeList As ArrayList 'A list of the windowset images to be hidden.
        Dim isDevMode As Boolean = False
        Dim isTestMode As Boolean = False
        Dim isSecurityAdmin As Boolean

        '------------------------------------------------------------
        'Get the Server Mode
        Select Case CommonConstants.GetMilenixPKSetting(CommonConstants.MilenixPKSetting.MilenixPKMode)
            ' The mode match is exact and case-sensitive. Any other value leaves both flags False,
            ' so every mode-gated block below treats it as production.
            Case "Dev"
                isDevMode = True
            Case "Test"
                isTestMode = True
        End Select
        '------------------------------------------------------------

        isSecurityAdmin = CSSharedFunctions.IsUserAuthorized_InternalOptions(UserObject)

        'MilenixCanAccessPartsConfigurator

        Dim canAccessPartsConfigurator As Boolean = False
        ' This is a plain substring test on the security XML, so the permission name counts
        ' wherever it appears, whatever its value. The special-order and other-item checks further
        ' down instead require value="1".
        If Not LibraryObject Is Nothing _
            AndAlso Not LibraryObject.UserObject Is Nothing _
            AndAlso Not LibraryObject.UserObject.SecurityXML Is Nothing _
            AndAlso LibraryObject.UserObject.SecurityXML.Contains("Milenix_CanAccessPartsConfigurator") Then canAccessPartsConfigurator = True


        ' Images are collected first and removed in a separate pass, so wsImages is never changed
        ' while it is being enumerated.
        removeList = New ArrayList

        ' get all windowsets for custom check to make sure they did not add new ones
        Dim windowsetList As ArrayList = Me.DataAccess.GetAllWindowsets()

        Dim dontRemove As New ArrayList
        Dim isCGIMYQClient As Boolean = False
        ' With no client info or no groupings, the client is treated as not CGIMYQ, and 2630-2632
        ' are hidden.
        If Not Me.clientInfo Is Nothing AndAlso Not Me.clientInfo.Groupings Is Nothing Then
            For Each g As ClientGrouping In Me.clientInfo.Groupings
                If g.IntegrationID = "CGIMYQ" Then isCGIMYQClient = True
            Next
        End If

        ' Only IDs returned by GetAllWindowsets can be hidden. An image whose ID is absent from
        ' that list is always kept.
        For Each win As WindowSetInfo In windowsetList
            Select Case win.WindowSetID
                Case 177, 178, 179, 176, 188, 190, 191, 189, 866, 867, 868, 869, 875, 876, 877, 878, 1576, 1577, 1598, 1599
                    'We already have an updated Handing Plan.
                    dontRemove.Add(win.WindowSetID)
            End Select
            'Custom 14317 start
            Select Case win.WindowSetID
                Case 1456, 1457, 1458, 1459, 1460, 1461, 1462, 1463, 1464, 1465, 1466, 1467, 1468, 1469, 1470, 1651, 1604, 1605
                    'Top & Bottom handing plan needs to be active per case 14317, 14351, 14389.
                    dontRemove.Add(win.WindowSetID)
            End Select
            'Custom 14317 stop

            Select Case win.WindowSetID
                Case 2082, 2088, 1974
                    'Grid unit parent windowsets should not show that way.  Need to change icon naming as well case 16504.
                    'case 1974 primary fence 16044
                    dontRemove.Add(win.WindowSetID)
            End Select

            '#16627 Other Milenix Parts items added to the Other Milenix Item option in windowset form.
            If Not UserObject Is Nothing AndAlso isSecurityAdmin = False Then
                ' This runs only when a user object exists. With no user, these IDs stay visible
                ' even when isSecurityAdmin is False.
                Select Case win.WindowSetID
                    'Per Case 16729 - Other Milenix Parts should be able to be added with the System Administrator Role
                    Case 2512, 2513, 2529, 2626, 2627, 2628, 2629
                        dontRemove.Add(win.WindowSetID)
                End Select
            End If

            'CustomImplementationOnly  "Center Guide Rail" and "End Guide Rail" to Windows-ET windowsets.
            '16630 removing standard option
            If Not UserObject Is Nothing AndAlso isSecurityAdmin = False Then
                Select Case win.WindowSetID
                    Case 1674, 1842, 1846, 1845
                        dontRemove.Add(win.WindowSetID)
                End Select
            End If


            Select Case win.WindowSetID
                Case 1504, 1505, 1506, 1507, 1508, 1509, 1510, 1511, 1512, 1513, 1514, 1515, 1516, 1517 _
                    , 1518, 1519, 1520, 1521, 1522, 1545, 1546, 1547 _
                    , 1548, 1550, 1551, 1552, 1553, 1554, 1555, 1556 _
                    , 1557, 1558, 1559, 1560, 1561, 1562, 1563, 1612, 1613, 1655 ' case 11978 
                    dontRemove.Add(win.WindowSetID)
            End Select
            ' This tests Dev only, so these are hidden in Test as well as production.
            If Not isDevMode Then
                Select Case win.WindowSetID
                    Case 2439, 2440, 2441, 2442, 2443, 2444, 2445, 2446, 2447, 2448, 2449, 2450, 2451, 2452
                        'Windows-ET By system with Zero Loss handle will be a configured hardware.  
                        '13340 16619
                        '#16629 Do not show custom Milenix parts in release (ShipDate). These are Linked configured items.
                        dontRemove.Add(win.WindowSetID)
                End Select
            End If
            ' These are hidden only when the mode is neither Dev nor Test.
            If Not (isDevMode Or isTestMode) Then
                Select Case win.WindowSetID
                    Case 2526, 2527
                        dontRemove.Add(win.WindowSetID)
                End Select
            End If
            'Card id 1. New Configured Milenix Parts
            Select Case win.WindowSetID
                Case 2469, 2470, 2471, 2472 _
                   , 2474, 2477 _
                   , 2490, 2491, 2492, 2493 _
                   , 2495, 2498 _
                   , 2542, 2543 _
                    , 2545, 2548 _
                   , 2555, 2556 'Card id 23338
                    dontRemove.Add(win.WindowSetID)
            End Select

            'Card id 2 Hide following Standard Parts for To Be Researching data
            Select Case win.WindowSetID
                Case 2170, 2171, 2172, 2173, 2174, 2176, 2177, 2178 _
                    , 2179, 2180, 2181, 2182, 2183, 2184, 2185, 2186 _
                    , 2187, 2188, 2189, 2190, 2191
                    dontRemove.Add(win.WindowSetID)
            End Select
            '*************************************
            If Not isDevMode Then
                Select Case win.WindowSetID
                    'Panel
                    Case 1682, 1684, 1685, 1686, 1687, 1688, 1690, 2128, 2130, 2425, 2426
                        dontRemove.Add(win.WindowSetID)
                End Select
                ' 2427 is shown outside Dev only to security admins or users holding the
                ' parts-configurator permission.
                If Not (isSecurityAdmin Or canAccessPartsConfigurator) Then
                    If win.WindowSetID = 2427 Then dontRemove.Add(win.WindowSetID)
                End If
            End If
            '*************************************
            If Not LibraryObject Is Nothing _
                AndAlso Not LibraryObject.UserObject Is Nothing _
                AndAlso Not LibraryObject.UserObject.SecurityXML Is Nothing _
                AndAlso (Not LibraryObject.UserObject.SecurityXML.Contains("<Milenix_CanUseSpecialOrder value=""1""") And Not isDevMode _
                Or Not (isDevMode Or isTestMode)) Then
                ' And binds tighter than Or, so this means (no special-order flag And not Dev) Or
                ' (neither Dev nor Test). The result: always hidden in production, hidden in Test
                ' without the flag, never hidden in Dev. If SecurityXML is Nothing, the block is
                ' skipped and 2525 stays visible.
                Select Case win.WindowSetID
                    Case 2525 '1Foot (1-1/2") Wide Special Order Oddball - Hinges Top, Bottom, One Side  add end with 6 spacers 
                        dontRemove.Add(win.WindowSetID)
                End Select
            End If
            Select Case win.WindowSetID
                'Addition pick one item per the original conversation.		   
                Case 1682, 1688, 1687, 1686, 2128, 2591, 2592 'Custom Panel Product
                    dontRemove.Add(win.WindowSetID)
            End Select
            '*************************************
            '#24120 move standard window sets per request submitted lost
            If Not LibraryObject Is Nothing _
                AndAlso Not LibraryObject.UserObject Is Nothing _
                AndAlso Not LibraryObject.UserObject.SecurityXML Is Nothing _
            AndAlso (Not LibraryObject.UserObject.SecurityXML.Contains("<Milenix_CanAccessOtherMilenixItem value=""1""") And Not isDevMode) Then
                ' These are hidden outside Dev for users without value="1" on the other-item
                ' permission. They are not hidden when the user or SecurityXML is missing.
                Select Case win.WindowSetID
                    Case 1361, 1362, 1363, 1571, 2514, 1472, 1366, 2518, 2625
                        dontRemove.Add(win.WindowSetID)
                End Select
            End If
            Select Case win.WindowSetID
                Case 1364, 1365
                    'Milenix Number
                    dontRemove.Add(win.WindowSetID)
            End Select

            Select Case win.WindowSetID
                Case 1395, 1396, 1397, 1570, 2519, 2516, 1473, 1371, 1370, 1398
                    dontRemove.Add(win.WindowSetID)
            End Select
            '#19457 removing sun room windowsets from prod - keep in dev/test only
            If Not isSecurityAdmin OrElse Not (isDevMode Or isTestMode) Then
                ' Not admin OrElse production means these show only to security admins in Dev or
                ' Test. The same rule applies to the next two blocks and to the Extras block.
                Select Case win.WindowSetID
                    Case 2355, 2356, 2357, 2358, 2359, 2360, 2361, 2362, 2363, 2364, 2365, 2366, 2367, 2368, 2369, 2370, 2371, 2372, 2373, 2374, 2375, 2376 _
                        , 2377, 2378, 2379, 2380, 2381, 2382, 2383, 2384, 2385, 2386, 2387, 2388, 2389 'This is the sun room windowsets.                       
                        dontRemove.Add(win.WindowSetID)
                End Select
            End If
            '#20457 Sliding windowsets should not be available for the scope of release for Milenix.
            If Not isSecurityAdmin OrElse Not (isDevMode Or isTestMode) Then
                Select Case win.WindowSetID
                    'These are the horizontal sliders ShipDate.
                    Case 2321, 2322, 2323, 2324, 2325, 2326, 2327, 2328, 2329, 2330, 2331, 2332, 2333, 2334, 2335, 2336, 2337, 2338, 2339, 2340, 2341, 2342
                        dontRemove.Add(win.WindowSetID)
                End Select
            End If
            If Not isSecurityAdmin OrElse Not (isDevMode Or isTestMode) Then
                Select Case win.WindowSetID
                    Case 1428, 1429, 1430, 1569, 2517, 2515, 1474, 1431, 1432, 1433
                        dontRemove.Add(win.WindowSetID)
                End Select
            End If
            '#21796 Remove Oddball specials.
            If Not isSecurityAdmin Then
                ' These are hidden from non-admins in every mode, Dev included.
                Select Case win.WindowSetID
                    '#20469
                    Case 2240, 2241, 2242, 2243, 2244, 2245, 2246, 2247, 2248, 2249, 2250, 2251, 2252, 2253, 2254, 2255, 2256, 2257, 2258, 2259 _
                        , 2260, 2261, 2262, 2263, 2264, 2265, 2266, 2267, 2268, 2269, 2270, 2271, 2272, 2273, 2274, 2275, 2276, 2277, 2278, 2279 _
                        , 2280, 2281, 2282, 2283, 2284, 2285, 2286, 2287, 2288, 2289, 2290, 2291, 2292, 2293, 2294, 2295, 2296, 2297, 2298, 2299 _
                        , 2300, 2301, 2302, 2303, 2304, 2305, 2306, 2307, 2308, 2309, 2310, 2311, 2312, 2313, 2314, 2315, 2316, 2317, 2318, 2319 _
                        , 2320, 2397, 2403, 2405, 2411, 2413, 2415, 2417, 2419, 2420 _
                        , 2421, 2422, 2423, 2461
                        dontRemove.Add(win.WindowSetID)
                End Select
            End If

            ' Remove sub Oddball windowsets in Prod mode
            If Not isSecurityAdmin OrElse Not (isDevMode Or isTestMode) Then
                Select Case win.WindowSetID
                    ' Extras
                    Case 2343, 2344, 2345, 2346, 2347, 2348, 2349, 2350, 2351, 2353, 2354, 2504, 2505, 2390, 2391, 2392, 2393, 2394, 2437 _
                            , 2521, 2530, 2532, 2554, 2560 'EP, Ship Date
                        dontRemove.Add(win.WindowSetID)
                End Select
            End If

            ' Remove sub special windowsets under Prod mode
            If Not isDevMode Then
                ' 1651 and 1655 also appear in earlier always-added lists, so they are hidden in
                ' Dev too.
                Select Case win.WindowSetID
                    Case 1638, 1639, 1640, 1641, 1642, 1643, 1644, 1645, 1646, 1647, 1648, 1649, 1650, 1651, 1652, 1653, 1654, 1655, 1656, 1657 _
                            , 1658, 1659, 1660, 1661, 1662, 1663, 1664, 1665, 1666, 1667, 1668, 1669, 1670, 1671, 2455 ' Specials
                        dontRemove.Add(win.WindowSetID)
                End Select
            End If

            '14142 Remove mitre Hot Box.
            If Not isSecurityAdmin Then
                Select Case win.WindowSetID
                    Case 929, 1335
                        dontRemove.Add(win.WindowSetID)
                End Select
            End If


            '#18793
            If Not isDevMode Then
                Select Case win.WindowSetID
                    Case 1855 '2 or 3 Door Cabinet Under Sink. Vertical Boxes on Sides and Middle
                        dontRemove.Add(win.WindowSetID)
                End Select
            End If
            'case 23883
            If Not isCGIMYQClient Then
                Select Case win.WindowSetID
                    Case 2630, 2631, 2632
                        dontRemove.Add(win.WindowSetID)
                End Select
            End If

        Next

        ' now, remove all the windowsets we don't need
        ' because bug 8501 is not resolved by SC
        ' we need another loop to avoid a enumeration collection changed error
        For Each image As Data.WindowSetImages In wsImages
            ' Several IDs are added more than once across the lists. Exit For stops at the first
            ' match, so each image enters removeList at most once.
            For Each windowsetID As Integer In dontRemove
                If windowsetID = image.WindowSetID Then
                    removeList.Add(image)
                    Exit For
                End If
            Next
        Next

        ' The removal happens only after the enumeration of wsImages has finished.
        For Each image As Data.WindowSetImages In removeList
            wsImages.Remove(image)
        Next

        Return MyBase.ModifyWindowSetImagesList(wsImages, LowerWSID)

    End Function

    ''' <summary>
    ''' The base result is returned unchanged except for panels of folding or multi-slide doors
    ''' whose layout has "Number of Panels Wide". ShownSeparate is ByRef, so setting it here changes
    ''' the caller's value.
    ''' </summary>
    Protected Overrides Function GetSubUnitNamesSR(ByRef windowset As WeltaRia.AWindowset, ByRef window As WeltaRia.AWindow, ByRef SUType As WeltaRia.SubUnitTypes, ByRef ShownSeparate As Boolean) As String()
        'Returns a list of the names of the sub units based on Type. To be overridden, if needed.
        'Glass not shown as normal sub unit.

        'Always check if this method is implemented otherwise unforseen engine functionality may occur
        Dim subUnitNames As String() = MyBase.GetSubUnitNamesSR(windowset, window, SUType, ShownSeparate)
        Select Case SUType
            Case WeltaRia.SubUnitTypes.Glass
                ShownSeparate = False   'keep glass from separating into two cells in part/glass grid
            Case WeltaRia.SubUnitTypes.Screens
                ShownSeparate = False
            Case WeltaRia.SubUnitTypes.Panels
                'Use custom sub unit names for Folding Door FrameOnly 14547.
                If CC_IsFoldingDoorOrWindow(window) = True Or CC_IsMultiSlide(window) = True Then 'case 20071
                    'See if the user already input the number of panels wide we need to handle.
                    If Not window.ParentWindowset Is Nothing Then
                        ' Custom slab names are used only when the question exists; otherwise the
                        ' base names are returned.
                        If Not window.ParentWindowset.LayoutQuestions.Item("Number of Panels Wide") Is Nothing Then
                            Dim panelsWide As Single = window.ParentWindowset.LayoutQuestions.Item("Number of Panels Wide").CurrentFloatValue
                            Dim slabList As New WindowList
                            For Each w As AWindow In window.SubUnits.GetByType(SubUnitTypes.Panels)
                                slabList.Add(w)
                            Next
                            'Be sure to set the order of the slabs based on location.
                            Dim start As Single = 0.0
                            ' Reordering is limited to 2-4 panels, and only the first and last
                            ' StartX are compared. For example, StartX 60, 30, 0 is reversed to 0,
                            ' 30, 60, so Slab 1 is the leftmost.
                            If slabList.Count >= 2 And slabList.Count <= 4 Then
                                If slabList.Item(0).StartX > slabList.Item((slabList.Count - 1)).StartX Then
                                    ' The panel sub units are taken out of SubUnits and added back
                                    ' in reversed order; other sub units stay in place.
                                    For Each w As AWindow In slabList
                                        window.SubUnits.Remove(w)
                                    Next
                                    slabList.Reverse()
                                    window.SubUnits.AddRange(slabList)
                                End If
                            End If

                            ' Panels are renamed in slabList order whether or not they were
                            ' reversed; a name is written only when it differs.
                            For i As Integer = 0 To slabList.Count - 1
                                If slabList.Item(i).SubUnitName <> "Slab " + (i + 1).ToString Then slabList.Item(i).SubUnitName = "Slab " + (i + 1).ToString
                            Next

                            'Set the slab names accordingly.
                            Dim slabs As String() = CType(New String(CType((panelsWide - 1), Integer)) {}, String())
                            For i As Integer = 1 To CType(panelsWide, Integer)
                                slabs(i - 1) = "Slab " & i.ToString
                            Next
                            Return slabs
                        End If
                    End If
                End If
                'CustomImplementationOnly 13559 'keep panel from separating grid in part/glass window when adding through script
        End Select
        Return subUnitNames
    End Function

    Public Overrides Sub BeforeWindowSetApplyLayoutChanges(ByVal windowset As WeltaRia.AWindowset)
        '---------------------------------------------------------------------------------------------
        'PURPOSE:       To do any custom processing of the windowset before the layout generator
        '               re-computes the drawing geometry of each of the windowset's windows.
        'NOTE:          This function is called after the INTERFACE WindowsetChanged function.
        '               The WindowsetChanged function is called after the windowset database object
        '               is created and before it is saved and added to the database.  You should
        '               do as much processing as you can in the WindowsetChanged rather than in
        '               this function because in this function the Layout Generator is being called
        '               and the Layout Generator is an extremely slow process.
        '---------------------------------------------------------------------------------------------
        MyBase.BeforeWindowSetApplyLayoutChanges(windowset)

        ' A source windowset is stored in the bag under this ID-based key when this windowset is
        ' added from another windowset's item options.
        Dim bag As Hashtable = windowset.PropertyBag
        If Not bag Is Nothing Then
            ' grab from the hashtable if we just added this windowset
            ' from another windowset item options
            Dim key As String = windowset.ID.ToString() + "Linked SourceWS by TargetWS for SyncWSData"
            Dim sourceWS As Object
            Dim TargetWS As AWindowset
            If bag.Contains(key) Then
                sourceWS = bag.Item(key)
                ' The stored object is cast to AWindowset, and anything else throws here. It is
                ' passed to SyncWindowset as the first argument, with the windowset being laid out
                ' second, before the layout geometry is computed.
                TargetWS = CType(sourceWS, AWindowset)
                SyncWindowset(TargetWS, windowset)
                ' The key is removed only after the sync returns, so each stored link is applied
                ' once. If SyncWindowset throws, the key remains for the next layout.
                bag.Remove(key)
            End If
        End If
    End Sub

    ''' <summary>
    ''' The base processing runs first. The 1 x 1 sizes set below are applied after the layout
    ''' generator has computed the geometry for this pass.
    ''' </summary>
    Public Overrides Sub AfterWindowSetApplyLayoutChanges(ByVal windowset As WeltaRia.AWindowset)
        '---------------------------------------------------------------------------------------------
        'PURPOSE:       To do any custom processing of the windowset after the layout generator
        '               re-computes the drawing geometry of each of the windowset's windows.
        'NOTE:          This function is called after the INTERFACE WindowsetChanged function.
        '               The WindowsetChanged function is called after the windowset database object
        '               is created and before it is saved and added to the database.  You should
        '               do as much processing as you can in the WindowsetChanged rather than in
        '               this function because in this function the Layout Generator is being called
        '               and the Layout Generator is an extremely slow process.
        '---------------------------------------------------------------------------------------------
        MyBase.AfterWindowSetApplyLayoutChanges(windowset)

        '#12478 Reduce any protruding width and height.
        For Each w As AWindow In windowset.Windows
            Select Case True
                ' Or does not short-circuit, so every CC_ test is evaluated for each window.
                ' Stand-alone component parts are shrunk unless they are glass, screen or panel
                ' insert.
                Case CC_IsOtherMilenixItem(w) Or CC_IsOtherMilenixPart(w) Or CC_IsLinealBulkParts(w) Or CC_IsCustomUnit(w) _
                    Or CC_IsSpecialOrderItem(w) Or CC_IsTestItem(w) Or (CC_IsStandAloneComponentParts(w) And Not (CC_IsStandAloneComponentPartsGlass(w) Or CC_IsStandAloneComponentPartsScreen(w) Or CC_IsStandAloneComponentPartsPanelInsert(w)))
                    w.Width = 1.0
                    w.Height = 1.0
            End Select
        Next

        '#12680 Grow Size should be hidden and not checked for Unit hardware type windowsets by default.
        If windowset.Shape = WindowTypes.GridUnit Or windowset.Shape = WindowTypes.UnitStyles Then
            ' This applies to both GridUnit and UnitStyles shapes. It hides the option and also
            ' clears it.
            windowset.KeepGrowVisible = False
            windowset.GrowSize = False
        End If
    End Sub

#End Region 'IWindowsetInitialSetup Members
    End Class
