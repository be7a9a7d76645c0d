' Sets a width-based "Base Price" on the unit price mod of each of the first iWindowCount windows
' that passes at least one of ten condition tables, and logs that price to the pricing history.
' The single method walks the windows by index and reads the matching price mod container and
' window info. It then tests the tables in the order 21 to 25, then 11 to 15, using GoTo jumps
' instead of nested Ifs. Custom conditions are computed through CustomCondition and cached on the
' window info, so the tables share that work. Any match jumps to one shared action that calls
' DimensionalLookup, SetPriceModValue and AddPricingHistory in that order.
Option Strict Off
Imports System
Imports System.Math
Imports WeltaRia.BusLogic
Imports WeltaRia.Data
Imports WeltaRia.Data.High
Imports WeltaRia.Pricing
Imports WeltaRia.DataAccess
Imports WeltaRia.Interface
Imports WeltaRia
Partial Public Class GeneratedScript_Pricing
    Inherits NonCS_Pricing


    ''' <summary>
    ''' Sets the "Base Price" price mod of each window that passes any one of ten condition tables,
    ''' using a width-based lookup, and records it in the pricing history.
    ''' </summary>
    <WeltaRia.JitInPKCachingAttribute()> _
    Private Sub GeneratePriceMods_PB8_S27(ByVal iWindowCount As Integer, ByVal iMullCount As Integer, ByVal iWindowsetCount As Integer, ByVal oWrap As WeltaRia.AVSAWrapping, ByVal wrapProps As WrapInfo_PB8, ByVal lWsInfos() As WindowSetInfo_PB8, ByVal lMullInfos() As MullInfo_PB8, ByVal lWinInfos() As WindowInfo_PB8, ByVal lGaInfos() As GrilleAppInfo_PB8, ByVal lGlassInfos()() As GlassInfo_PB8, ByVal lSlabInfos()() As SlabInfo_PB8, ByVal lWoodPanelInfos()() As WoodPanelInfo_PB8)
        Dim fPrice As Single
        Dim fDim1 As Single
        Dim fDim2 As Single
        Dim oGa As GrilleAppInfo_PB8
        ' bCheck is the only state carried from a table's tests to its end label: each test
        ' overwrites it, and the label reads whatever the last executed test left.
        Dim bCheck As Boolean
        ' oUpm is both the argument handed to every custom condition and the container whose Base
        ' Price is set, so the conditions and the price act on the same unit price mod.
        Dim oUpm As PriceModContainer
        ' oIV's CF_ and CFNotSet_ fields act as the condition cache for the current window.
        Dim oIV As WindowInfo_PB8
        Dim oWS As WindowSetInfo_PB8 = Nothing

        ' Window infos, grille infos and unit price mods are read at the same index, so all three
        ' must be aligned per window and hold at least iWindowCount entries. A count of zero
        ' leaves every price mod untouched.
        For iIV As Integer = 0 To iWindowCount - 1
            ' Unlike the info arrays, the price mod list is class state rather than an argument,
            ' and m_iPriceBookID is likewise read from the class in every CustomCondition call.
            oUpm = m_lUnitPriceMods.Item(iIV)
            ' An info array shorter than iWindowCount throws IndexOutOfRangeException here rather
            ' than skipping the window.
            oIV = lWinInfos(iIV)
            oGa = lGaInfos(iIV)
            ' The first window set that contains this window wins, and the search stops there.
            For iWS As Integer = 0 To iWindowsetCount - 1
                ' Contains tests whether the window object itself, oIV.oWindow, is in each set's
                ' Windows collection. With iWindowsetCount zero the loop body never runs.
                If lWsInfos(iWS).windowSet.Windows.Contains(oIV.oWindow) Then
                    oWS = lWsInfos(iWS)
                    ' Exit For leaves only the window set search, and the outer window loop goes
                    ' on to the table tests.
                    Exit For
                End If
            Next iWS

' Tests run cheapest first: the shape, series and answer comparisons can reject a window before
' any CustomCondition call. A window whose shape is not the EM type fails every table at the first
' term, so it causes no custom condition or IsVisible call at all.
TableCondition_Id21:
            ' Tables 21 to 25 share this base test and differ only in the transom kind they
            ' require. Together they accept a window that is not loose frame, not loose glass, a
            ' standard round top, and a casement/awning, swinging door, sliding door, single hung
            ' or double hung transom. The performance answer counts only while its question is
            ' visible, and AndAlso skips the IsVisible call once an earlier term fails.
            bCheck = oIV.iShape = WindowTypes.lu_Windows_EM AndAlso
                    oIV.iSeriesID = 37 AndAlso
                    oIV.QV26_Performance_PerformanceAnswer = "Impact Missile D - Zone 4" AndAlso
                    IsVisible(oIV.Q26_Performance_Performance)
            ' A failing check jumps to this table's end label with bCheck False, which falls
            ' through to the next table's test. The same pattern follows every check in every
            ' table.
            If Not bCheck Then GoTo EndTableCondition_Id21

            ' Each custom condition is evaluated at most once per window. The CF value is cached
            ' on the window info and its CFNotSet flag is cleared, so later tables reuse the
            ' stored result. The result is stored before the flag is cleared, so if
            ' CustomCondition throws, the flag stays set and no unset CF value is read as cached.
            If oIV.CFNotSet_IsCasementAwningTransom Then
                oIV.CF_IsCasementAwningTransom = CustomCondition("IsCasementAwningTransom", New CustomPricingConditionParam(oUpm, m_iPriceBookID))
                oIV.CFNotSet_IsCasementAwningTransom = False
            End If
            ' The test reads the cached field, not the call's return value, so it behaves the same
            ' whether the value was computed just now or by an earlier table in this window's
            ' pass.
            bCheck = oIV.CF_IsCasementAwningTransom
            If Not bCheck Then GoTo EndTableCondition_Id21

            If oIV.CFNotSet_IsLooseFrame Then
                oIV.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New CustomPricingConditionParam(oUpm, m_iPriceBookID))
                oIV.CFNotSet_IsLooseFrame = False
            End If
            ' The loose frame and loose glass flags are negated, so a True result from
            ' CustomCondition rejects the window here.
            bCheck = Not oIV.CF_IsLooseFrame
            If Not bCheck Then GoTo EndTableCondition_Id21

            If oIV.CFNotSet_IsLooseGlass Then
                oIV.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam(oUpm, m_iPriceBookID))
                oIV.CFNotSet_IsLooseGlass = False
            End If
            bCheck = Not oIV.CF_IsLooseGlass
            If Not bCheck Then GoTo EndTableCondition_Id21

            If oIV.CFNotSet_IsStandardRoundTop Then
                oIV.CF_IsStandardRoundTop = CustomCondition("IsStandardRoundTop", New CustomPricingConditionParam(oUpm, m_iPriceBookID))
                oIV.CFNotSet_IsStandardRoundTop = False
            End If
            ' The round top test is table 21's last one, so its result reaches the end label
            ' directly, with no GoTo.
            bCheck = oIV.CF_IsStandardRoundTop

' On a match, control leaves the table chain at once, so the later tables are never tested for
' this window and their extra custom conditions are not computed.
EndTableCondition_Id21:
            If bCheck Then GoTo TableAction_Id21

TableCondition_Id22:
            ' Example: a Zone 4 window that is not loose frame or loose glass, is a standard round
            ' top, and whose only true transom flag is sliding door. Table 21 computes
            ' IsCasementAwningTransom, gets False and falls through to here. Table 22 computes
            ' frame, glass and round top, then fails on IsSwingingDoorTransom. Table 23 reuses the
            ' three cached flags, computes IsSlidingDoorTransom and matches. That is six
            ' CustomCondition calls in all, one per flag.
            bCheck = oIV.iShape = WindowTypes.lu_Windows_EM AndAlso
                    oIV.iSeriesID = 37 AndAlso
                    oIV.QV26_Performance_PerformanceAnswer = "Impact Missile D - Zone 4" AndAlso
                    IsVisible(oIV.Q26_Performance_Performance)
            If Not bCheck Then GoTo EndTableCondition_Id22

            If oIV.CFNotSet_IsLooseFrame Then
                oIV.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New CustomPricingConditionParam(oUpm, m_iPriceBookID))
                oIV.CFNotSet_IsLooseFrame = False
            End If
            bCheck = Not oIV.CF_IsLooseFrame
            If Not bCheck Then GoTo EndTableCondition_Id22

            If oIV.CFNotSet_IsLooseGlass Then
                oIV.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam(oUpm, m_iPriceBookID))
                oIV.CFNotSet_IsLooseGlass = False
            End If
            bCheck = Not oIV.CF_IsLooseGlass
            If Not bCheck Then GoTo EndTableCondition_Id22

            If oIV.CFNotSet_IsStandardRoundTop Then
                oIV.CF_IsStandardRoundTop = CustomCondition("IsStandardRoundTop", New CustomPricingConditionParam(oUpm, m_iPriceBookID))
                oIV.CFNotSet_IsStandardRoundTop = False
            End If
            bCheck = oIV.CF_IsStandardRoundTop
            If Not bCheck Then GoTo EndTableCondition_Id22

            If oIV.CFNotSet_IsSwingingDoorTransom Then
                oIV.CF_IsSwingingDoorTransom = CustomCondition("IsSwingingDoorTransom", New CustomPricingConditionParam(oUpm, m_iPriceBookID))
                oIV.CFNotSet_IsSwingingDoorTransom = False
            End If
            ' Table 22 ends on its transom test, while table 21 puts its transom test first. Since
            ' results are cached, the order affects only which conditions are computed before a
            ' failure.
            bCheck = oIV.CF_IsSwingingDoorTransom

EndTableCondition_Id22:
            If bCheck Then GoTo TableAction_Id22

TableCondition_Id23:
            bCheck = oIV.iShape = WindowTypes.lu_Windows_EM AndAlso
                    oIV.iSeriesID = 37 AndAlso
                    oIV.QV26_Performance_PerformanceAnswer = "Impact Missile D - Zone 4" AndAlso
                    IsVisible(oIV.Q26_Performance_Performance)
            If Not bCheck Then GoTo EndTableCondition_Id23

            If oIV.CFNotSet_IsLooseFrame Then
                oIV.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New CustomPricingConditionParam(oUpm, m_iPriceBookID))
                oIV.CFNotSet_IsLooseFrame = False
            End If
            bCheck = Not oIV.CF_IsLooseFrame
            If Not bCheck Then GoTo EndTableCondition_Id23

            If oIV.CFNotSet_IsLooseGlass Then
                oIV.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam(oUpm, m_iPriceBookID))
                oIV.CFNotSet_IsLooseGlass = False
            End If
            bCheck = Not oIV.CF_IsLooseGlass
            If Not bCheck Then GoTo EndTableCondition_Id23

            ' Table 23 tests its transom kind before round top, the reverse of table 22. Both
            ' orders accept the same windows, since every term must hold.
            If oIV.CFNotSet_IsSlidingDoorTransom Then
                oIV.CF_IsSlidingDoorTransom = CustomCondition("IsSlidingDoorTransom", New CustomPricingConditionParam(oUpm, m_iPriceBookID))
                oIV.CFNotSet_IsSlidingDoorTransom = False
            End If
            bCheck = oIV.CF_IsSlidingDoorTransom
            If Not bCheck Then GoTo EndTableCondition_Id23

            If oIV.CFNotSet_IsStandardRoundTop Then
                oIV.CF_IsStandardRoundTop = CustomCondition("IsStandardRoundTop", New CustomPricingConditionParam(oUpm, m_iPriceBookID))
                oIV.CFNotSet_IsStandardRoundTop = False
            End If
            bCheck = oIV.CF_IsStandardRoundTop

EndTableCondition_Id23:
            If bCheck Then GoTo TableAction_Id23

TableCondition_Id24:
            bCheck = oIV.iShape = WindowTypes.lu_Windows_EM AndAlso
                    oIV.iSeriesID = 37 AndAlso
                    oIV.QV26_Performance_PerformanceAnswer = "Impact Missile D - Zone 4" AndAlso
                    IsVisible(oIV.Q26_Performance_Performance)
            If Not bCheck Then GoTo EndTableCondition_Id24

            If oIV.CFNotSet_IsLooseFrame Then
                oIV.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New CustomPricingConditionParam(oUpm, m_iPriceBookID))
                oIV.CFNotSet_IsLooseFrame = False
            End If
            bCheck = Not oIV.CF_IsLooseFrame
            If Not bCheck Then GoTo EndTableCondition_Id24

            If oIV.CFNotSet_IsLooseGlass Then
                oIV.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam(oUpm, m_iPriceBookID))
                oIV.CFNotSet_IsLooseGlass = False
            End If
            bCheck = Not oIV.CF_IsLooseGlass
            If Not bCheck Then GoTo EndTableCondition_Id24

            ' If an earlier table got past its round top test for this window, the frame, glass
            ' and round top flags are already cached, so IsSingleHungTransom is the only new
            ' CustomCondition call this table can make.
            If oIV.CFNotSet_IsSingleHungTransom Then
                oIV.CF_IsSingleHungTransom = CustomCondition("IsSingleHungTransom", New CustomPricingConditionParam(oUpm, m_iPriceBookID))
                oIV.CFNotSet_IsSingleHungTransom = False
            End If
            bCheck = oIV.CF_IsSingleHungTransom
            If Not bCheck Then GoTo EndTableCondition_Id24

            If oIV.CFNotSet_IsStandardRoundTop Then
                oIV.CF_IsStandardRoundTop = CustomCondition("IsStandardRoundTop", New CustomPricingConditionParam(oUpm, m_iPriceBookID))
                oIV.CFNotSet_IsStandardRoundTop = False
            End If
            bCheck = oIV.CF_IsStandardRoundTop

EndTableCondition_Id24:
            If bCheck Then GoTo TableAction_Id24

TableCondition_Id25:
            bCheck = oIV.iShape = WindowTypes.lu_Windows_EM AndAlso
                    oIV.iSeriesID = 37 AndAlso
                    oIV.QV26_Performance_PerformanceAnswer = "Impact Missile D - Zone 4" AndAlso
                    IsVisible(oIV.Q26_Performance_Performance)
            If Not bCheck Then GoTo EndTableCondition_Id25

            ' Like table 21, table 25 puts its transom test right after the base test, so a window
            ' that is not a double hung transom is rejected before the shared flags are read.
            If oIV.CFNotSet_IsDoubleHungTransom Then
                oIV.CF_IsDoubleHungTransom = CustomCondition("IsDoubleHungTransom", New CustomPricingConditionParam(oUpm, m_iPriceBookID))
                oIV.CFNotSet_IsDoubleHungTransom = False
            End If
            bCheck = oIV.CF_IsDoubleHungTransom
            If Not bCheck Then GoTo EndTableCondition_Id25

            If oIV.CFNotSet_IsLooseFrame Then
                oIV.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New CustomPricingConditionParam(oUpm, m_iPriceBookID))
                oIV.CFNotSet_IsLooseFrame = False
            End If
            bCheck = Not oIV.CF_IsLooseFrame
            If Not bCheck Then GoTo EndTableCondition_Id25

            If oIV.CFNotSet_IsLooseGlass Then
                oIV.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam(oUpm, m_iPriceBookID))
                oIV.CFNotSet_IsLooseGlass = False
            End If
            bCheck = Not oIV.CF_IsLooseGlass
            If Not bCheck Then GoTo EndTableCondition_Id25

            If oIV.CFNotSet_IsStandardRoundTop Then
                oIV.CF_IsStandardRoundTop = CustomCondition("IsStandardRoundTop", New CustomPricingConditionParam(oUpm, m_iPriceBookID))
                oIV.CFNotSet_IsStandardRoundTop = False
            End If
            bCheck = oIV.CF_IsStandardRoundTop

EndTableCondition_Id25:
            ' A Zone 4 window that fails here still runs tables 11 to 15, but each one stops at
            ' the answer comparison, so IsVisible and CustomCondition are not called again.
            If bCheck Then GoTo TableAction_Id25

' Tables 11 to 15 repeat tables 21 to 25 condition for condition, with the High Velocity Hurricane
' Zone answer in place of the Zone 4 impact answer.
TableCondition_Id11:
            ' Because the answer must equal one of two different strings, a window can pass the
            ' base test of tables 21 to 25 or of tables 11 to 15, not both.
            bCheck = oIV.iShape = WindowTypes.lu_Windows_EM AndAlso
                    oIV.iSeriesID = 37 AndAlso
                    oIV.QV26_Performance_PerformanceAnswer = "High Velocity Hurricane Zone" AndAlso
                    IsVisible(oIV.Q26_Performance_Performance)
            If Not bCheck Then GoTo EndTableCondition_Id11

            ' For a window that passes this base test, tables 21 to 25 failed at the answer
            ' comparison, so none of its custom flags were computed by them, and table 11 starts
            ' the caching for this window.
            If oIV.CFNotSet_IsCasementAwningTransom Then
                oIV.CF_IsCasementAwningTransom = CustomCondition("IsCasementAwningTransom", New CustomPricingConditionParam(oUpm, m_iPriceBookID))
                oIV.CFNotSet_IsCasementAwningTransom = False
            End If
            bCheck = oIV.CF_IsCasementAwningTransom
            If Not bCheck Then GoTo EndTableCondition_Id11

            If oIV.CFNotSet_IsLooseFrame Then
                oIV.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New CustomPricingConditionParam(oUpm, m_iPriceBookID))
                oIV.CFNotSet_IsLooseFrame = False
            End If
            bCheck = Not oIV.CF_IsLooseFrame
            If Not bCheck Then GoTo EndTableCondition_Id11

            If oIV.CFNotSet_IsLooseGlass Then
                oIV.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam(oUpm, m_iPriceBookID))
                oIV.CFNotSet_IsLooseGlass = False
            End If
            bCheck = Not oIV.CF_IsLooseGlass
            If Not bCheck Then GoTo EndTableCondition_Id11

            If oIV.CFNotSet_IsStandardRoundTop Then
                oIV.CF_IsStandardRoundTop = CustomCondition("IsStandardRoundTop", New CustomPricingConditionParam(oUpm, m_iPriceBookID))
                oIV.CFNotSet_IsStandardRoundTop = False
            End If
            bCheck = oIV.CF_IsStandardRoundTop

EndTableCondition_Id11:
            If bCheck Then GoTo TableAction_Id11

TableCondition_Id12:
            ' Tables 12, 13 and 14 test the swinging door, sliding door and single hung transom
            ' flags in the same positions as tables 22, 23 and 24.
            bCheck = oIV.iShape = WindowTypes.lu_Windows_EM AndAlso
                    oIV.iSeriesID = 37 AndAlso
                    oIV.QV26_Performance_PerformanceAnswer = "High Velocity Hurricane Zone" AndAlso
                    IsVisible(oIV.Q26_Performance_Performance)
            If Not bCheck Then GoTo EndTableCondition_Id12

            If oIV.CFNotSet_IsLooseFrame Then
                oIV.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New CustomPricingConditionParam(oUpm, m_iPriceBookID))
                oIV.CFNotSet_IsLooseFrame = False
            End If
            bCheck = Not oIV.CF_IsLooseFrame
            If Not bCheck Then GoTo EndTableCondition_Id12

            If oIV.CFNotSet_IsLooseGlass Then
                oIV.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam(oUpm, m_iPriceBookID))
                oIV.CFNotSet_IsLooseGlass = False
            End If
            bCheck = Not oIV.CF_IsLooseGlass
            If Not bCheck Then GoTo EndTableCondition_Id12

            If oIV.CFNotSet_IsStandardRoundTop Then
                oIV.CF_IsStandardRoundTop = CustomCondition("IsStandardRoundTop", New CustomPricingConditionParam(oUpm, m_iPriceBookID))
                oIV.CFNotSet_IsStandardRoundTop = False
            End If
            bCheck = oIV.CF_IsStandardRoundTop
            If Not bCheck Then GoTo EndTableCondition_Id12

            If oIV.CFNotSet_IsSwingingDoorTransom Then
                oIV.CF_IsSwingingDoorTransom = CustomCondition("IsSwingingDoorTransom", New CustomPricingConditionParam(oUpm, m_iPriceBookID))
                oIV.CFNotSet_IsSwingingDoorTransom = False
            End If
            bCheck = oIV.CF_IsSwingingDoorTransom

EndTableCondition_Id12:
            If bCheck Then GoTo TableAction_Id12

TableCondition_Id13:
            bCheck = oIV.iShape = WindowTypes.lu_Windows_EM AndAlso
                    oIV.iSeriesID = 37 AndAlso
                    oIV.QV26_Performance_PerformanceAnswer = "High Velocity Hurricane Zone" AndAlso
                    IsVisible(oIV.Q26_Performance_Performance)
            If Not bCheck Then GoTo EndTableCondition_Id13

            If oIV.CFNotSet_IsLooseFrame Then
                oIV.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New CustomPricingConditionParam(oUpm, m_iPriceBookID))
                oIV.CFNotSet_IsLooseFrame = False
            End If
            bCheck = Not oIV.CF_IsLooseFrame
            If Not bCheck Then GoTo EndTableCondition_Id13

            If oIV.CFNotSet_IsLooseGlass Then
                oIV.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam(oUpm, m_iPriceBookID))
                oIV.CFNotSet_IsLooseGlass = False
            End If
            bCheck = Not oIV.CF_IsLooseGlass
            If Not bCheck Then GoTo EndTableCondition_Id13

            If oIV.CFNotSet_IsSlidingDoorTransom Then
                oIV.CF_IsSlidingDoorTransom = CustomCondition("IsSlidingDoorTransom", New CustomPricingConditionParam(oUpm, m_iPriceBookID))
                oIV.CFNotSet_IsSlidingDoorTransom = False
            End If
            bCheck = oIV.CF_IsSlidingDoorTransom
            If Not bCheck Then GoTo EndTableCondition_Id13

            If oIV.CFNotSet_IsStandardRoundTop Then
                oIV.CF_IsStandardRoundTop = CustomCondition("IsStandardRoundTop", New CustomPricingConditionParam(oUpm, m_iPriceBookID))
                oIV.CFNotSet_IsStandardRoundTop = False
            End If
            bCheck = oIV.CF_IsStandardRoundTop

EndTableCondition_Id13:
            If bCheck Then GoTo TableAction_Id13

TableCondition_Id14:
            bCheck = oIV.iShape = WindowTypes.lu_Windows_EM AndAlso
                    oIV.iSeriesID = 37 AndAlso
                    oIV.QV26_Performance_PerformanceAnswer = "High Velocity Hurricane Zone" AndAlso
                    IsVisible(oIV.Q26_Performance_Performance)
            If Not bCheck Then GoTo EndTableCondition_Id14

            If oIV.CFNotSet_IsLooseFrame Then
                oIV.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New CustomPricingConditionParam(oUpm, m_iPriceBookID))
                oIV.CFNotSet_IsLooseFrame = False
            End If
            bCheck = Not oIV.CF_IsLooseFrame
            If Not bCheck Then GoTo EndTableCondition_Id14

            If oIV.CFNotSet_IsLooseGlass Then
                oIV.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam(oUpm, m_iPriceBookID))
                oIV.CFNotSet_IsLooseGlass = False
            End If
            bCheck = Not oIV.CF_IsLooseGlass
            If Not bCheck Then GoTo EndTableCondition_Id14

            If oIV.CFNotSet_IsSingleHungTransom Then
                oIV.CF_IsSingleHungTransom = CustomCondition("IsSingleHungTransom", New CustomPricingConditionParam(oUpm, m_iPriceBookID))
                oIV.CFNotSet_IsSingleHungTransom = False
            End If
            bCheck = oIV.CF_IsSingleHungTransom
            If Not bCheck Then GoTo EndTableCondition_Id14

            If oIV.CFNotSet_IsStandardRoundTop Then
                oIV.CF_IsStandardRoundTop = CustomCondition("IsStandardRoundTop", New CustomPricingConditionParam(oUpm, m_iPriceBookID))
                oIV.CFNotSet_IsStandardRoundTop = False
            End If
            bCheck = oIV.CF_IsStandardRoundTop

EndTableCondition_Id14:
            If bCheck Then GoTo TableAction_Id14

TableCondition_Id15:
            ' As in table 25, the double hung test comes right after the base test, ahead of the
            ' shared loose and round top flags.
            bCheck = oIV.iShape = WindowTypes.lu_Windows_EM AndAlso
                    oIV.iSeriesID = 37 AndAlso
                    oIV.QV26_Performance_PerformanceAnswer = "High Velocity Hurricane Zone" AndAlso
                    IsVisible(oIV.Q26_Performance_Performance)
            If Not bCheck Then GoTo EndTableCondition_Id15

            If oIV.CFNotSet_IsDoubleHungTransom Then
                oIV.CF_IsDoubleHungTransom = CustomCondition("IsDoubleHungTransom", New CustomPricingConditionParam(oUpm, m_iPriceBookID))
                oIV.CFNotSet_IsDoubleHungTransom = False
            End If
            ' For a High Velocity Hurricane Zone window, a False double hung flag ends the chain
            ' here and, through the end label, goes on to the next window.
            bCheck = oIV.CF_IsDoubleHungTransom
            If Not bCheck Then GoTo EndTableCondition_Id15

            If oIV.CFNotSet_IsLooseFrame Then
                oIV.CF_IsLooseFrame = CustomCondition("IsLooseFrame", New CustomPricingConditionParam(oUpm, m_iPriceBookID))
                oIV.CFNotSet_IsLooseFrame = False
            End If
            bCheck = Not oIV.CF_IsLooseFrame
            If Not bCheck Then GoTo EndTableCondition_Id15

            If oIV.CFNotSet_IsLooseGlass Then
                oIV.CF_IsLooseGlass = CustomCondition("IsLooseGlass", New CustomPricingConditionParam(oUpm, m_iPriceBookID))
                oIV.CFNotSet_IsLooseGlass = False
            End If
            bCheck = Not oIV.CF_IsLooseGlass
            If Not bCheck Then GoTo EndTableCondition_Id15

            If oIV.CFNotSet_IsStandardRoundTop Then
                oIV.CF_IsStandardRoundTop = CustomCondition("IsStandardRoundTop", New CustomPricingConditionParam(oUpm, m_iPriceBookID))
                oIV.CFNotSet_IsStandardRoundTop = False
            End If
            bCheck = oIV.CF_IsStandardRoundTop

EndTableCondition_Id15:
            ' Only the last table skips to the next window on failure. A window that matches none
            ' of the ten tables gets no base price mod and no history entry from this method.
            If Not bCheck Then GoTo NextIteration_Id1
' Every table's action label is stacked here, so a match in any of the ten tables runs the same
' width lookup. The table order therefore decides only which custom conditions get evaluated
' before the first match, never which price is applied.
TableAction_Id1:
TableAction_Id21:
TableAction_Id22:
TableAction_Id23:
TableAction_Id24:
TableAction_Id25:
' Tables 11 to 15 land on the same action as tables 21 to 25, so both performance answers price
' from the same lookup table name.
TableAction_Id11:
TableAction_Id12:
TableAction_Id13:
TableAction_Id14:
' Falling through from table 15's end label with bCheck True reaches this point exactly as a GoTo
' would.
TableAction_Id15:
            ' The base price is looked up by the unit's width alone, with no rounding applied
            ' first, and the looked-up value is used directly as the price.
            fDim2 = DimensionalLookup(oUpm.ContainingUnit, Nothing, DimensionSets.ReturnWidth, False, Data.RoundFirst.None, "WindquestTransomHalfCircleBasePrices IPD", 0)
            fPrice = fDim2
            ' SetPriceModValue receives the raw lookup result, and this method applies no further
            ' adjustment to it.
            oUpm.SetPriceModValue("Base Price", fDim2)
            ' The history entry records the same value as the price mod; fPrice is only a copy of
            ' fDim2 passed as the resulting price.
            AddPricingHistory("Base Price", fDim2, iIV, -1, -1, -1, "=", 87965, fPrice, False)
' Target of the no-match jump. It sits directly before Next, so no statement of the action runs
' for a rejected window.
NextIteration_Id1:

        Next iIV

    End Sub

End Class
