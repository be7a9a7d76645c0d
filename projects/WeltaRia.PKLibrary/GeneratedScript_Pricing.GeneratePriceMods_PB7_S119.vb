' Applies three unit-level price modifiers for one price book part: a wide-stile surcharge on each
' window, a special stile and rail price on each glass sub-unit, and a combination price on each
' window. Each rule is a cascade of alternatives. Each alternative combines answer tests, each
' paired with an IsVisible check, with named custom conditions evaluated through CustomCondition.
' The first alternative whose tests all pass decides the outcome. Custom condition results are
' cached on the window and glass info objects through paired CFNotSet_ and CF_ fields, so a
' condition is evaluated at most once per object however many alternatives ask for it. Every
' applied modifier is written into the price-mod containers and also recorded through
' AddPricingHistory.
Option Strict Off
Option Explicit On

Imports System.Math
Imports WeltaRia.AVSAWrapping
Imports WeltaRia.PKLibrary.PKConstants
Imports WeltaRia.PKLibrary.PKEnums
Imports WeltaRia.eOperatorTypes
Imports WeltaRia.QuoteWrite
Imports WeltaRia.PKLibrary.TypeIList
Imports WeltaRia.PKLibrary.WeightCompute
Imports WeltaRia.DimExtract
Imports WeltaRia.PKLibrary.CostingOptFunctions
Imports WeltaRia.PKLibrary.GenericEnums
Imports WeltaRia.PKLibrary.DataAccess
Imports WeltaRia.PKLibrary.SharedFunctions

Partial Public Class GeneratedScript_Pricing
Inherits NonCS_Pricing


#Region "ProductBrand: GardenAire"
#Region "ProductType: Windows"

#Region "PART 7"

#Region "Generated Methods"
#Region "--- Price Mods ---"
#Region "----- Unit -----"
#Region "------- Whole Unit -------"
#Region "InitialPriceMod Section"
    ''' <summary>
    ''' Windows are visited in order 0 to iWindowCount - 1. The code expects m_lUnitPriceMods,
    ''' lWinInfos and lGaInfos to share that window order. It also expects lGlassInfos(i) to line
    ''' up, entry for entry, with the glass sub-units of m_lUnitPriceMods(i). Nothing is returned:
    ''' results land in the containers and the pricing history, and cached condition results stay on
    ''' the info objects after the method ends.
    ''' </summary>
    <WeltaRia.JitInPKCaching>
    Private Sub GeneratePriceMods_PB7_S119(ByVal iWindowCount As Integer, ByVal iMullCount As Integer, ByVal iWindowsetCount As Integer, ByVal oWrap As WeltaRia.AVSAWrapping, ByVal wrapProps As WrapInfo_PB7, _
       ByVal lWsInfos() As WindowSetInfo_PB7, ByVal lMullInfos() As MullInfo_PB7, ByVal lWinInfos() As WindowInfo_PB7, ByVal lGaInfos() As GrilleAppInfo_PB7, ByVal lGlassInfos()() As GlassInfo_PB7, _
       ByVal lSlabInfos()() As SlabInfo_PB7, ByVal lWoodPanelInfos()() As WoodPanelInfo_PB7)
        Dim i As Integer
        Dim j As Integer
        Dim k As Integer
        ' dTemp carries the value that is written to a price mod. dNewPriceMod keeps the rule's
        ' own operand, which is what AddPricingHistory receives as its last argument. For a
        ' multiplying rule the two therefore differ, while for an assigning rule they are equal.
        Dim dTemp As Single
        Dim dNewPriceMod As Single
        Dim ga As GrilleAppInfo_PB7
        Dim dgaPriceMod As PriceModContainer
        Dim bIsValid As Boolean
        Dim wd As WindowInfo_PB7
        Dim spm As PriceModContainer
        Dim ws As WindowSetInfo_PB7 = Nothing
        Dim glass As GlassInfo_PB7


        ' Each pass handles one window and writes only to that window's container and its glass
        ' sub-unit containers. When iWindowCount is zero the body never runs.
        For i = 0 To iWindowCount - 1
            ' Every window-level custom condition and custom value below is handed this container.
            ' The Wide Stiles and Combo modifiers are also read from and written to it.
            dgaPriceMod = m_lUnitPriceMods(i)
            wd = lWinInfos(i)
            ga = lGaInfos(i)

            ' Scans the window sets in order and keeps the first one whose Windows collection
            ' contains this window. Exit For stops the scan at that match, so later sets that also
            ' contain the window are ignored.
            For j = 0 To iWindowsetCount - 1
                If lWsInfos(j).windowSet.Windows.Contains(wd.oWindow) Then
                    ws = lWsInfos(j)
                    Exit For
                End If
            Next

            'Wide Stiles, Garden-Aire, Sliding Door
            bIsValid = wd.QV35_Unit_ModelAnswer = "Garden-Aire" AndAlso IsVisible(wd.Q35_Unit_Model)
            ' Every wide-stile alternative excludes the Oversized nominal size. The model test on
            ' the line above pairs the answer with IsVisible, so an answer left on a hidden
            ' question is not counted.
            bIsValid = bIsValid AndAlso wd.QV17_Unit_NominalSizeAnswer <> "Oversized"
            If bIsValid Then
                ' While CFNotSet_IsCompleteUnit is True, the condition is evaluated once through
                ' CustomCondition. The result is stored in CF_IsCompleteUnit and the flag is
                ' cleared. Later alternatives and later reads of this window info then reuse the
                ' stored value instead of evaluating it again.
                If wd.CFNotSet_IsCompleteUnit Then
                    wd.CF_IsCompleteUnit = CustomCondition("IsCompleteUnit", New CustomPricingConditionParam(dgaPriceMod, m_iPriceBookID))
                    wd.CFNotSet_IsCompleteUnit = False
                End If
                ' From here on each step runs only while bIsValid is still True. The first False
                ' therefore skips the rest of the alternative, and any conditions it never reached
                ' stay unevaluated and uncached.
                bIsValid = wd.CF_IsCompleteUnit
            End If

            If bIsValid Then
                ' This uses the same evaluate-once pattern. Example: if IsCompleteUnit passed and
                ' IsFourWide then fails, both results are now cached. The later alternatives that
                ' test the same names read the stored values without calling CustomCondition
                ' again.
                If wd.CFNotSet_IsFourWide Then
                    wd.CF_IsFourWide = CustomCondition("IsFourWide", New CustomPricingConditionParam(dgaPriceMod, m_iPriceBookID))
                    wd.CFNotSet_IsFourWide = False
                End If
                bIsValid = wd.CF_IsFourWide
            End If

            If bIsValid Then
                ' Every wide-stile alternative requires IsSlidingDoor. Whichever alternative
                ' reaches it first triggers the single evaluation, and every later one only reads
                ' the cached flag.
                If wd.CFNotSet_IsSlidingDoor Then
                    wd.CF_IsSlidingDoor = CustomCondition("IsSlidingDoor", New CustomPricingConditionParam(dgaPriceMod, m_iPriceBookID))
                    wd.CFNotSet_IsSlidingDoor = False
                End If
                bIsValid = wd.CF_IsSlidingDoor
            End If

            If bIsValid Then
                ' IsSubUnitIncludedSash is evaluated against the window container here. The glass
                ' loop below keeps its own separate cache for the same condition name, built on
                ' each glass sub-unit container.
                If wd.CFNotSet_IsSubUnitIncludedSash Then
                    wd.CF_IsSubUnitIncludedSash = CustomCondition("IsSubUnitIncludedSash", New CustomPricingConditionParam(dgaPriceMod, m_iPriceBookID))
                    wd.CFNotSet_IsSubUnitIncludedSash = False
                End If
                bIsValid = wd.CF_IsSubUnitIncludedSash
            End If

            If bIsValid Then
                ' IsWideStiles is tested last in every wide-stile alternative. It is therefore
                ' evaluated only for windows that passed every test ahead of it.
                If wd.CFNotSet_IsWideStiles Then
                    wd.CF_IsWideStiles = CustomCondition("IsWideStiles", New CustomPricingConditionParam(dgaPriceMod, m_iPriceBookID))
                    wd.CFNotSet_IsWideStiles = False
                End If
                bIsValid = wd.CF_IsWideStiles
            End If


            ' This block is entered only when the first alternative failed. bIsValid is rebuilt
            ' from scratch, so a partial pass above carries no weight here. This variant drops
            ' IsCompleteUnit and IsFourWide and instead requires the FAAFL hinging answer plus the
            ' IsLooseSash and IsSUAll conditions.
            If Not bIsValid Then
                'Added Left only with Sliding Door
                'Wide Stiles, Garden-Aire, Sliding Door, Left
                bIsValid = wd.QV35_Unit_ModelAnswer = "Garden-Aire" AndAlso IsVisible(wd.Q35_Unit_Model)
                ' The hinging answer is paired with its own visibility check, so a hidden hinging
                ' question makes this alternative fail before any custom condition is called.
                bIsValid = bIsValid AndAlso wd.QV20_Unit_HingingAnswer = "FAAFL" AndAlso IsVisible(wd.Q20_Unit_Hinging)
                bIsValid = bIsValid AndAlso wd.QV17_Unit_NominalSizeAnswer <> "Oversized"

                If bIsValid Then
                    ' IsLooseSash is first reached in this alternative. Once cached, it also
                    ' serves the FAAFR alternative and the model-independent hinge alternatives
                    ' further down.
                    If wd.CFNotSet_IsLooseSash Then
                        wd.CF_IsLooseSash = CustomCondition("IsLooseSash", New CustomPricingConditionParam(dgaPriceMod, m_iPriceBookID))
                        wd.CFNotSet_IsLooseSash = False
                    End If
                    bIsValid = wd.CF_IsLooseSash
                End If

                If bIsValid Then
                    ' If the first alternative already reached IsSlidingDoor, this is only a read
                    ' of the stored result.
                    If wd.CFNotSet_IsSlidingDoor Then
                        wd.CF_IsSlidingDoor = CustomCondition("IsSlidingDoor", New CustomPricingConditionParam(dgaPriceMod, m_iPriceBookID))
                        wd.CFNotSet_IsSlidingDoor = False
                    End If
                    bIsValid = wd.CF_IsSlidingDoor
                End If

                If bIsValid Then
                    ' IsSUAll appears only in the hinge-specific alternatives. Windows that never
                    ' pass a hinging test therefore never trigger its evaluation.
                    If wd.CFNotSet_IsSUAll Then
                        wd.CF_IsSUAll = CustomCondition("IsSUAll", New CustomPricingConditionParam(dgaPriceMod, m_iPriceBookID))
                        wd.CFNotSet_IsSUAll = False
                    End If
                    bIsValid = wd.CF_IsSUAll
                End If

                If bIsValid Then
                    If wd.CFNotSet_IsSubUnitIncludedSash Then
                        wd.CF_IsSubUnitIncludedSash = CustomCondition("IsSubUnitIncludedSash", New CustomPricingConditionParam(dgaPriceMod, m_iPriceBookID))
                        wd.CFNotSet_IsSubUnitIncludedSash = False
                    End If
                    bIsValid = wd.CF_IsSubUnitIncludedSash
                End If

                If bIsValid Then
                    If wd.CFNotSet_IsWideStiles Then
                        wd.CF_IsWideStiles = CustomCondition("IsWideStiles", New CustomPricingConditionParam(dgaPriceMod, m_iPriceBookID))
                        wd.CFNotSet_IsWideStiles = False
                    End If
                    bIsValid = wd.CF_IsWideStiles
                End If
            End If

            ' This mirrors the FAAFL alternative with the hinging answer FAAFR. A window holds one
            ' hinging answer, so at most one of these two hinge alternatives can get past its
            ' answer test.
            If Not bIsValid Then
                'Added Right only with Sliding Door
                'Wide Stiles, Garden-Aire, Sliding Door, Right
                bIsValid = wd.QV35_Unit_ModelAnswer = "Garden-Aire" AndAlso IsVisible(wd.Q35_Unit_Model)
                bIsValid = bIsValid AndAlso wd.QV20_Unit_HingingAnswer = "FAAFR" AndAlso IsVisible(wd.Q20_Unit_Hinging)
                bIsValid = bIsValid AndAlso wd.QV17_Unit_NominalSizeAnswer <> "Oversized"

                If bIsValid Then
                    ' When the FAAFL alternative failed only at its hinging test, IsLooseSash is
                    ' still unevaluated and is computed here for the first time.
                    If wd.CFNotSet_IsLooseSash Then
                        wd.CF_IsLooseSash = CustomCondition("IsLooseSash", New CustomPricingConditionParam(dgaPriceMod, m_iPriceBookID))
                        wd.CFNotSet_IsLooseSash = False
                    End If
                    bIsValid = wd.CF_IsLooseSash
                End If

                If bIsValid Then
                    If wd.CFNotSet_IsSlidingDoor Then
                        wd.CF_IsSlidingDoor = CustomCondition("IsSlidingDoor", New CustomPricingConditionParam(dgaPriceMod, m_iPriceBookID))
                        wd.CFNotSet_IsSlidingDoor = False
                    End If
                    bIsValid = wd.CF_IsSlidingDoor
                End If

                If bIsValid Then
                    If wd.CFNotSet_IsSUAll Then
                        wd.CF_IsSUAll = CustomCondition("IsSUAll", New CustomPricingConditionParam(dgaPriceMod, m_iPriceBookID))
                        wd.CFNotSet_IsSUAll = False
                    End If
                    bIsValid = wd.CF_IsSUAll
                End If

                If bIsValid Then
                    If wd.CFNotSet_IsSubUnitIncludedSash Then
                        wd.CF_IsSubUnitIncludedSash = CustomCondition("IsSubUnitIncludedSash", New CustomPricingConditionParam(dgaPriceMod, m_iPriceBookID))
                        wd.CFNotSet_IsSubUnitIncludedSash = False
                    End If
                    bIsValid = wd.CF_IsSubUnitIncludedSash
                End If

                If bIsValid Then
                    If wd.CFNotSet_IsWideStiles Then
                        wd.CF_IsWideStiles = CustomCondition("IsWideStiles", New CustomPricingConditionParam(dgaPriceMod, m_iPriceBookID))
                        wd.CFNotSet_IsWideStiles = False
                    End If
                    bIsValid = wd.CF_IsWideStiles
                End If
            End If

            ' These are the same tests as the first alternative, but for the Complementary Forgent
            ' - Wood model. The two model answers exclude each other, so for any window only one
            ' model family can pass its model test.
            If Not bIsValid Then
                'Wide Stiles, Complementary Forgent - Wood
                bIsValid = wd.QV35_Unit_ModelAnswer = "Complementary Forgent - Wood" AndAlso IsVisible(wd.Q35_Unit_Model)
                bIsValid = bIsValid AndAlso wd.QV17_Unit_NominalSizeAnswer <> "Oversized"
                If bIsValid Then
                    ' For a window of this model, the Garden-Aire alternatives stopped at their
                    ' model test, so this is usually the first evaluation of IsCompleteUnit.
                    If wd.CFNotSet_IsCompleteUnit Then
                        wd.CF_IsCompleteUnit = CustomCondition("IsCompleteUnit", New CustomPricingConditionParam(dgaPriceMod, m_iPriceBookID))
                        wd.CFNotSet_IsCompleteUnit = False
                    End If
                    bIsValid = wd.CF_IsCompleteUnit
                End If

                If bIsValid Then
                    If wd.CFNotSet_IsFourWide Then
                        wd.CF_IsFourWide = CustomCondition("IsFourWide", New CustomPricingConditionParam(dgaPriceMod, m_iPriceBookID))
                        wd.CFNotSet_IsFourWide = False
                    End If
                    bIsValid = wd.CF_IsFourWide
                End If

                If bIsValid Then
                    If wd.CFNotSet_IsSlidingDoor Then
                        wd.CF_IsSlidingDoor = CustomCondition("IsSlidingDoor", New CustomPricingConditionParam(dgaPriceMod, m_iPriceBookID))
                        wd.CFNotSet_IsSlidingDoor = False
                    End If
                    bIsValid = wd.CF_IsSlidingDoor
                End If

                If bIsValid Then
                    If wd.CFNotSet_IsSubUnitIncludedSash Then
                        wd.CF_IsSubUnitIncludedSash = CustomCondition("IsSubUnitIncludedSash", New CustomPricingConditionParam(dgaPriceMod, m_iPriceBookID))
                        wd.CFNotSet_IsSubUnitIncludedSash = False
                    End If
                    bIsValid = wd.CF_IsSubUnitIncludedSash
                End If

                If bIsValid Then
                    If wd.CFNotSet_IsWideStiles Then
                        wd.CF_IsWideStiles = CustomCondition("IsWideStiles", New CustomPricingConditionParam(dgaPriceMod, m_iPriceBookID))
                        wd.CFNotSet_IsWideStiles = False
                    End If
                    bIsValid = wd.CF_IsWideStiles
                End If
            End If

            ' This is the FAAFL hinge alternative for the Complementary Forgent - Wood model, with
            ' the same condition sequence as the Garden-Aire FAAFL case.
            If Not bIsValid Then
                'Added Left only with Sliding Door
                'Wide Stiles, Complementary Forgent - Wood, Sliding Door, Left 
                bIsValid = wd.QV35_Unit_ModelAnswer = "Complementary Forgent - Wood" AndAlso IsVisible(wd.Q35_Unit_Model)
                bIsValid = bIsValid AndAlso wd.QV20_Unit_HingingAnswer = "FAAFL" AndAlso IsVisible(wd.Q20_Unit_Hinging)
                bIsValid = bIsValid AndAlso wd.QV17_Unit_NominalSizeAnswer <> "Oversized"

                If bIsValid Then
                    If wd.CFNotSet_IsLooseSash Then
                        wd.CF_IsLooseSash = CustomCondition("IsLooseSash", New CustomPricingConditionParam(dgaPriceMod, m_iPriceBookID))
                        wd.CFNotSet_IsLooseSash = False
                    End If
                    bIsValid = wd.CF_IsLooseSash
                End If

                If bIsValid Then
                    If wd.CFNotSet_IsSlidingDoor Then
                        wd.CF_IsSlidingDoor = CustomCondition("IsSlidingDoor", New CustomPricingConditionParam(dgaPriceMod, m_iPriceBookID))
                        wd.CFNotSet_IsSlidingDoor = False
                    End If
                    bIsValid = wd.CF_IsSlidingDoor
                End If

                If bIsValid Then
                    If wd.CFNotSet_IsSUAll Then
                        wd.CF_IsSUAll = CustomCondition("IsSUAll", New CustomPricingConditionParam(dgaPriceMod, m_iPriceBookID))
                        wd.CFNotSet_IsSUAll = False
                    End If
                    bIsValid = wd.CF_IsSUAll
                End If

                If bIsValid Then
                    If wd.CFNotSet_IsSubUnitIncludedSash Then
                        wd.CF_IsSubUnitIncludedSash = CustomCondition("IsSubUnitIncludedSash", New CustomPricingConditionParam(dgaPriceMod, m_iPriceBookID))
                        wd.CFNotSet_IsSubUnitIncludedSash = False
                    End If
                    bIsValid = wd.CF_IsSubUnitIncludedSash
                End If

                If bIsValid Then
                    If wd.CFNotSet_IsWideStiles Then
                        wd.CF_IsWideStiles = CustomCondition("IsWideStiles", New CustomPricingConditionParam(dgaPriceMod, m_iPriceBookID))
                        wd.CFNotSet_IsWideStiles = False
                    End If
                    bIsValid = wd.CF_IsWideStiles
                End If
            End If

            ' This is the FAAFR hinge alternative for the Complementary Forgent - Wood model. It
            ' is reached only after its FAAFL counterpart failed.
            If Not bIsValid Then
                'Added right only with Sliding Door
                'Wide Stiles, Complementary Forgent - Wood, Sliding Door, Right
                bIsValid = wd.QV35_Unit_ModelAnswer = "Complementary Forgent - Wood" AndAlso IsVisible(wd.Q35_Unit_Model)
                bIsValid = bIsValid AndAlso wd.QV20_Unit_HingingAnswer = "FAAFR" AndAlso IsVisible(wd.Q20_Unit_Hinging)
                bIsValid = bIsValid AndAlso wd.QV17_Unit_NominalSizeAnswer <> "Oversized"

                If bIsValid Then
                    If wd.CFNotSet_IsLooseSash Then
                        wd.CF_IsLooseSash = CustomCondition("IsLooseSash", New CustomPricingConditionParam(dgaPriceMod, m_iPriceBookID))
                        wd.CFNotSet_IsLooseSash = False
                    End If
                    bIsValid = wd.CF_IsLooseSash
                End If

                If bIsValid Then
                    If wd.CFNotSet_IsSlidingDoor Then
                        wd.CF_IsSlidingDoor = CustomCondition("IsSlidingDoor", New CustomPricingConditionParam(dgaPriceMod, m_iPriceBookID))
                        wd.CFNotSet_IsSlidingDoor = False
                    End If
                    bIsValid = wd.CF_IsSlidingDoor
                End If

                If bIsValid Then
                    If wd.CFNotSet_IsSUAll Then
                        wd.CF_IsSUAll = CustomCondition("IsSUAll", New CustomPricingConditionParam(dgaPriceMod, m_iPriceBookID))
                        wd.CFNotSet_IsSUAll = False
                    End If
                    bIsValid = wd.CF_IsSUAll
                End If

                If bIsValid Then
                    If wd.CFNotSet_IsSubUnitIncludedSash Then
                        wd.CF_IsSubUnitIncludedSash = CustomCondition("IsSubUnitIncludedSash", New CustomPricingConditionParam(dgaPriceMod, m_iPriceBookID))
                        wd.CFNotSet_IsSubUnitIncludedSash = False
                    End If
                    bIsValid = wd.CF_IsSubUnitIncludedSash
                End If

                If bIsValid Then
                    If wd.CFNotSet_IsWideStiles Then
                        wd.CF_IsWideStiles = CustomCondition("IsWideStiles", New CustomPricingConditionParam(dgaPriceMod, m_iPriceBookID))
                        wd.CFNotSet_IsWideStiles = False
                    End If
                    bIsValid = wd.CF_IsWideStiles
                End If

            End If

            ' This fallback ignores the model entirely but adds IsVistaLuxe. A window of any model
            ' can therefore still receive the surcharge when that condition holds.
            If Not bIsValid Then
                'Wide Stiles
                'Not Oversized
                bIsValid = wd.QV17_Unit_NominalSizeAnswer <> "Oversized"
                If bIsValid Then
                    ' A window that already went through a model-specific complete-unit
                    ' alternative has IsCompleteUnit cached. For such a window this step and the
                    ' next two cost no new evaluations.
                    If wd.CFNotSet_IsCompleteUnit Then
                        wd.CF_IsCompleteUnit = CustomCondition("IsCompleteUnit", New CustomPricingConditionParam(dgaPriceMod, m_iPriceBookID))
                        wd.CFNotSet_IsCompleteUnit = False
                    End If
                    bIsValid = wd.CF_IsCompleteUnit
                End If

                If bIsValid Then
                    If wd.CFNotSet_IsFourWide Then
                        wd.CF_IsFourWide = CustomCondition("IsFourWide", New CustomPricingConditionParam(dgaPriceMod, m_iPriceBookID))
                        wd.CFNotSet_IsFourWide = False
                    End If
                    bIsValid = wd.CF_IsFourWide
                End If

                If bIsValid Then
                    If wd.CFNotSet_IsSlidingDoor Then
                        wd.CF_IsSlidingDoor = CustomCondition("IsSlidingDoor", New CustomPricingConditionParam(dgaPriceMod, m_iPriceBookID))
                        wd.CFNotSet_IsSlidingDoor = False
                    End If
                    bIsValid = wd.CF_IsSlidingDoor
                End If

                If bIsValid Then
                    If wd.CFNotSet_IsSubUnitIncludedSash Then
                        wd.CF_IsSubUnitIncludedSash = CustomCondition("IsSubUnitIncludedSash", New CustomPricingConditionParam(dgaPriceMod, m_iPriceBookID))
                        wd.CFNotSet_IsSubUnitIncludedSash = False
                    End If
                    bIsValid = wd.CF_IsSubUnitIncludedSash
                End If

                If bIsValid Then
                    ' IsVistaLuxe appears only in the model-independent alternatives. It is
                    ' evaluated only after every model-specific alternative has failed.
                    If wd.CFNotSet_IsVistaLuxe Then
                        wd.CF_IsVistaLuxe = CustomCondition("IsVistaLuxe", New CustomPricingConditionParam(dgaPriceMod, m_iPriceBookID))
                        wd.CFNotSet_IsVistaLuxe = False
                    End If
                    bIsValid = wd.CF_IsVistaLuxe
                End If

                If bIsValid Then
                    If wd.CFNotSet_IsWideStiles Then
                        wd.CF_IsWideStiles = CustomCondition("IsWideStiles", New CustomPricingConditionParam(dgaPriceMod, m_iPriceBookID))
                        wd.CFNotSet_IsWideStiles = False
                    End If
                    bIsValid = wd.CF_IsWideStiles
                End If
            End If

            ' This is the model-independent FAAFL alternative. It uses the loose-sash sequence
            ' from the model-specific hinge cases plus the IsVistaLuxe requirement.
            If Not bIsValid Then
                'Added Left only with Sliding Door
                'Wide Stiles, Sliding Door, Left
                bIsValid = wd.QV20_Unit_HingingAnswer = "FAAFL" AndAlso IsVisible(wd.Q20_Unit_Hinging)
                bIsValid = bIsValid AndAlso wd.QV17_Unit_NominalSizeAnswer <> "Oversized"

                ' Example: a Garden-Aire window with FAAFL hinging that failed at IsSUAll already
                ' has IsLooseSash, IsSlidingDoor and IsSUAll cached. This alternative then fails
                ' again at IsSUAll without any new CustomCondition call.
                If bIsValid Then
                    If wd.CFNotSet_IsLooseSash Then
                        wd.CF_IsLooseSash = CustomCondition("IsLooseSash", New CustomPricingConditionParam(dgaPriceMod, m_iPriceBookID))
                        wd.CFNotSet_IsLooseSash = False
                    End If
                    bIsValid = wd.CF_IsLooseSash
                End If

                If bIsValid Then
                    If wd.CFNotSet_IsSlidingDoor Then
                        wd.CF_IsSlidingDoor = CustomCondition("IsSlidingDoor", New CustomPricingConditionParam(dgaPriceMod, m_iPriceBookID))
                        wd.CFNotSet_IsSlidingDoor = False
                    End If
                    bIsValid = wd.CF_IsSlidingDoor
                End If

                If bIsValid Then
                    If wd.CFNotSet_IsSUAll Then
                        wd.CF_IsSUAll = CustomCondition("IsSUAll", New CustomPricingConditionParam(dgaPriceMod, m_iPriceBookID))
                        wd.CFNotSet_IsSUAll = False
                    End If
                    bIsValid = wd.CF_IsSUAll
                End If

                If bIsValid Then
                    If wd.CFNotSet_IsSubUnitIncludedSash Then
                        wd.CF_IsSubUnitIncludedSash = CustomCondition("IsSubUnitIncludedSash", New CustomPricingConditionParam(dgaPriceMod, m_iPriceBookID))
                        wd.CFNotSet_IsSubUnitIncludedSash = False
                    End If
                    bIsValid = wd.CF_IsSubUnitIncludedSash
                End If

                If bIsValid Then
                    ' IsVistaLuxe may already be cached from the model-independent complete-unit
                    ' alternative above. In that case this is only a read.
                    If wd.CFNotSet_IsVistaLuxe Then
                        wd.CF_IsVistaLuxe = CustomCondition("IsVistaLuxe", New CustomPricingConditionParam(dgaPriceMod, m_iPriceBookID))
                        wd.CFNotSet_IsVistaLuxe = False
                    End If
                    bIsValid = wd.CF_IsVistaLuxe
                End If

                If bIsValid Then
                    If wd.CFNotSet_IsWideStiles Then
                        wd.CF_IsWideStiles = CustomCondition("IsWideStiles", New CustomPricingConditionParam(dgaPriceMod, m_iPriceBookID))
                        wd.CFNotSet_IsWideStiles = False
                    End If
                    bIsValid = wd.CF_IsWideStiles
                End If
            End If


            ' This is the last wide-stile alternative, for FAAFR hinging without a model test. If
            ' it also fails, bIsValid stays False and no surcharge is applied.
            If Not bIsValid Then
                'Added Right only with Sliding Door
                'Wide Stiles, Sliding Door, Right
                bIsValid = wd.QV20_Unit_HingingAnswer = "FAAFR" AndAlso IsVisible(wd.Q20_Unit_Hinging)
                bIsValid = bIsValid AndAlso wd.QV17_Unit_NominalSizeAnswer <> "Oversized"

                If bIsValid Then
                    If wd.CFNotSet_IsLooseSash Then
                        wd.CF_IsLooseSash = CustomCondition("IsLooseSash", New CustomPricingConditionParam(dgaPriceMod, m_iPriceBookID))
                        wd.CFNotSet_IsLooseSash = False
                    End If
                    bIsValid = wd.CF_IsLooseSash
                End If

                If bIsValid Then
                    If wd.CFNotSet_IsSlidingDoor Then
                        wd.CF_IsSlidingDoor = CustomCondition("IsSlidingDoor", New CustomPricingConditionParam(dgaPriceMod, m_iPriceBookID))
                        wd.CFNotSet_IsSlidingDoor = False
                    End If
                    bIsValid = wd.CF_IsSlidingDoor
                End If

                If bIsValid Then
                    If wd.CFNotSet_IsSUAll Then
                        wd.CF_IsSUAll = CustomCondition("IsSUAll", New CustomPricingConditionParam(dgaPriceMod, m_iPriceBookID))
                        wd.CFNotSet_IsSUAll = False
                    End If
                    bIsValid = wd.CF_IsSUAll
                End If

                If bIsValid Then
                    If wd.CFNotSet_IsSubUnitIncludedSash Then
                        wd.CF_IsSubUnitIncludedSash = CustomCondition("IsSubUnitIncludedSash", New CustomPricingConditionParam(dgaPriceMod, m_iPriceBookID))
                        wd.CFNotSet_IsSubUnitIncludedSash = False
                    End If
                    bIsValid = wd.CF_IsSubUnitIncludedSash
                End If

                If bIsValid Then
                    If wd.CFNotSet_IsVistaLuxe Then
                        wd.CF_IsVistaLuxe = CustomCondition("IsVistaLuxe", New CustomPricingConditionParam(dgaPriceMod, m_iPriceBookID))
                        wd.CFNotSet_IsVistaLuxe = False
                    End If
                    bIsValid = wd.CF_IsVistaLuxe
                End If

                If bIsValid Then
                    If wd.CFNotSet_IsWideStiles Then
                        wd.CF_IsWideStiles = CustomCondition("IsWideStiles", New CustomPricingConditionParam(dgaPriceMod, m_iPriceBookID))
                        wd.CFNotSet_IsWideStiles = False
                    End If
                    bIsValid = wd.CF_IsWideStiles
                End If

            End If


            ' This block is reached when any of the nine alternatives passed. The rule multiplies
            ' whatever Wide Stiles value the container already holds by 4. For example, an
            ' existing value of 1.5 becomes 6, while an existing 0 stays 0.
            If bIsValid Then
                ' dTemp is built up from zero and then incremented, which gives the factor 4. That
                ' factor is saved in dNewPriceMod before dTemp is overwritten by the product.
                dTemp = 0
                dTemp += 4
                dNewPriceMod = dTemp
                ' The current value must be read before SetPriceModValue overwrites it. Otherwise
                ' the factor would be applied to the already-updated amount.
                dTemp = dTemp * dgaPriceMod.GetPriceModValue("Wide Stiles")
                dgaPriceMod.SetPriceModValue("Wide Stiles", dTemp)
                ' The history entry records the product as its value, the "x" operator, and the
                ' window index. It passes -1 for the sub-unit fields and the factor 4 as the new
                ' price mod.
                AddPricingHistory("Wide Stiles", dTemp, i, -1, -1, -1, "x", 86255, dNewPriceMod)
            End If


            ' Walks the glass sub-units of this window's container. The same k indexes both the
            ' container's sub-unit list and lGlassInfos(i), so the two must share order, and
            ' lGlassInfos(i) needs at least as many entries or the array access throws. With no
            ' glass sub-units the loop body is skipped.
            For k = 0 To dgaPriceMod.lSubUnits(SubUnitTypes.eGlass).Count - 1
                ' spm is the per-glass container. Glass-level conditions and the price lookup
                ' receive it, not the window container.
                spm = dgaPriceMod.lSubUnits(SubUnitTypes.eGlass)(k)
                glass = lGlassInfos(i)(k)


                'Special Stiles\Rail Size, Garden-Aire, Specify Stiles and Rails
                bIsValid = glass.QV80_Unit_ModelAnswer = "Garden-Aire" AndAlso IsVisible(glass.Q80_Unit_Model)
                ' This is the first of six alternatives for the special stile and rail price. It
                ' requires a Garden-Aire model, the Specify Stiles and Rails panel style, sliding
                ' door, sub-unit included sash, and TurnedOff being false. Both answer tests are
                ' visibility-guarded.
                bIsValid = bIsValid AndAlso glass.QV189_Unit_PanelStyleAnswer = "Specify Stiles and Rails" AndAlso IsVisible(glass.Q189_Unit_PanelStyle)
                If bIsValid Then
                    ' Glass info objects carry their own CFNotSet_ and CF_ pairs, evaluated
                    ' against spm. A window-level result for the same condition name is not reused
                    ' here.
                    If glass.CFNotSet_IsSlidingDoor Then
                        glass.CF_IsSlidingDoor = CustomCondition("IsSlidingDoor", New CustomPricingConditionParam(spm, m_iPriceBookID))
                        glass.CFNotSet_IsSlidingDoor = False
                    End If
                    bIsValid = glass.CF_IsSlidingDoor
                End If

                If bIsValid Then
                    If glass.CFNotSet_IsSubUnitIncludedSash Then
                        glass.CF_IsSubUnitIncludedSash = CustomCondition("IsSubUnitIncludedSash", New CustomPricingConditionParam(spm, m_iPriceBookID))
                        glass.CFNotSet_IsSubUnitIncludedSash = False
                    End If
                    bIsValid = glass.CF_IsSubUnitIncludedSash
                End If

                If bIsValid Then
                    ' TurnedOff is the only condition used negated. The alternative passes when
                    ' the cached result is False, and it fails when the condition holds.
                    If glass.CFNotSet_TurnedOff Then
                        glass.CF_TurnedOff = CustomCondition("TurnedOff", New CustomPricingConditionParam(spm, m_iPriceBookID))
                        glass.CFNotSet_TurnedOff = False
                    End If
                    bIsValid = Not glass.CF_TurnedOff
                End If

                ' This alternative requires D190 answered Yes instead of the panel style, still
                ' for Garden-Aire. Unlike the alternative above, it does not consult TurnedOff.
                If Not bIsValid Then
                    bIsValid = glass.DV190_ModifyStilesandRailsAnswer = "Yes" AndAlso IsVisible(glass.D190_ModifyStilesandRails)
                    bIsValid = bIsValid AndAlso glass.QV80_Unit_ModelAnswer = "Garden-Aire" AndAlso IsVisible(glass.Q80_Unit_Model)

                    If bIsValid Then
                        ' If the previous alternative got past its answer tests, IsSlidingDoor is
                        ' already cached and only read here.
                        If glass.CFNotSet_IsSlidingDoor Then
                            glass.CF_IsSlidingDoor = CustomCondition("IsSlidingDoor", New CustomPricingConditionParam(spm, m_iPriceBookID))
                            glass.CFNotSet_IsSlidingDoor = False
                        End If
                        bIsValid = glass.CF_IsSlidingDoor
                    End If

                    If bIsValid Then
                        If glass.CFNotSet_IsSubUnitIncludedSash Then
                            glass.CF_IsSubUnitIncludedSash = CustomCondition("IsSubUnitIncludedSash", New CustomPricingConditionParam(spm, m_iPriceBookID))
                            glass.CFNotSet_IsSubUnitIncludedSash = False
                        End If
                        bIsValid = glass.CF_IsSubUnitIncludedSash
                    End If
                End If

                'Special Stiles\Rail Size, Complementary Forgent - Wood, Specify Stiles and Rails
                If Not bIsValid Then
                    ' This alternative makes the same checks as the first glass alternative, but
                    ' for the Complementary Forgent - Wood model.
                    bIsValid = glass.QV80_Unit_ModelAnswer = "Complementary Forgent - Wood" AndAlso IsVisible(glass.Q80_Unit_Model)
                    bIsValid = bIsValid AndAlso glass.QV189_Unit_PanelStyleAnswer = "Specify Stiles and Rails" AndAlso IsVisible(glass.Q189_Unit_PanelStyle)
                    If bIsValid Then
                        If glass.CFNotSet_IsSlidingDoor Then
                            glass.CF_IsSlidingDoor = CustomCondition("IsSlidingDoor", New CustomPricingConditionParam(spm, m_iPriceBookID))
                            glass.CFNotSet_IsSlidingDoor = False
                        End If
                        bIsValid = glass.CF_IsSlidingDoor
                    End If

                    If bIsValid Then
                        If glass.CFNotSet_IsSubUnitIncludedSash Then
                            glass.CF_IsSubUnitIncludedSash = CustomCondition("IsSubUnitIncludedSash", New CustomPricingConditionParam(spm, m_iPriceBookID))
                            glass.CFNotSet_IsSubUnitIncludedSash = False
                        End If
                        bIsValid = glass.CF_IsSubUnitIncludedSash
                    End If

                    If bIsValid Then
                        If glass.CFNotSet_TurnedOff Then
                            glass.CF_TurnedOff = CustomCondition("TurnedOff", New CustomPricingConditionParam(spm, m_iPriceBookID))
                            glass.CFNotSet_TurnedOff = False
                        End If
                        bIsValid = Not glass.CF_TurnedOff
                    End If

                End If

                ' This is the D190 Yes alternative for the Complementary Forgent - Wood model.
                ' Like its Garden-Aire counterpart, it has no TurnedOff test.
                If Not bIsValid Then
                    bIsValid = glass.DV190_ModifyStilesandRailsAnswer = "Yes" AndAlso IsVisible(glass.D190_ModifyStilesandRails)
                    bIsValid = bIsValid AndAlso glass.QV80_Unit_ModelAnswer = "Complementary Forgent - Wood" AndAlso IsVisible(glass.Q80_Unit_Model)

                    If bIsValid Then
                        If glass.CFNotSet_IsSlidingDoor Then
                            glass.CF_IsSlidingDoor = CustomCondition("IsSlidingDoor", New CustomPricingConditionParam(spm, m_iPriceBookID))
                            glass.CFNotSet_IsSlidingDoor = False
                        End If
                        bIsValid = glass.CF_IsSlidingDoor
                    End If

                    If bIsValid Then
                        If glass.CFNotSet_IsSubUnitIncludedSash Then
                            glass.CF_IsSubUnitIncludedSash = CustomCondition("IsSubUnitIncludedSash", New CustomPricingConditionParam(spm, m_iPriceBookID))
                            glass.CFNotSet_IsSubUnitIncludedSash = False
                        End If
                        bIsValid = glass.CF_IsSubUnitIncludedSash
                    End If
                End If

                'Special Stiles\Rail Size, Specify Stiles and Rails
                If Not bIsValid Then
                    ' This alternative has no model test. It requires IsVistaLuxe on the glass
                    ' sub-unit, along with the panel style, sliding door, sub-unit sash and not
                    ' TurnedOff.
                    bIsValid = glass.QV189_Unit_PanelStyleAnswer = "Specify Stiles and Rails" AndAlso IsVisible(glass.Q189_Unit_PanelStyle)
                    If bIsValid Then
                        If glass.CFNotSet_IsSlidingDoor Then
                            glass.CF_IsSlidingDoor = CustomCondition("IsSlidingDoor", New CustomPricingConditionParam(spm, m_iPriceBookID))
                            glass.CFNotSet_IsSlidingDoor = False
                        End If
                        bIsValid = glass.CF_IsSlidingDoor
                    End If

                    If bIsValid Then
                        If glass.CFNotSet_IsSubUnitIncludedSash Then
                            glass.CF_IsSubUnitIncludedSash = CustomCondition("IsSubUnitIncludedSash", New CustomPricingConditionParam(spm, m_iPriceBookID))
                            glass.CFNotSet_IsSubUnitIncludedSash = False
                        End If
                        bIsValid = glass.CF_IsSubUnitIncludedSash
                    End If
                    If bIsValid Then
                        ' IsVistaLuxe for glass is evaluated only in the two model-independent
                        ' alternatives, so it is only computed after all four model-specific ones
                        ' have failed.
                        If glass.CFNotSet_IsVistaLuxe Then
                            glass.CF_IsVistaLuxe = CustomCondition("IsVistaLuxe", New CustomPricingConditionParam(spm, m_iPriceBookID))
                            glass.CFNotSet_IsVistaLuxe = False
                        End If
                        bIsValid = glass.CF_IsVistaLuxe
                    End If
                    If bIsValid Then
                        If glass.CFNotSet_TurnedOff Then
                            glass.CF_TurnedOff = CustomCondition("TurnedOff", New CustomPricingConditionParam(spm, m_iPriceBookID))
                            glass.CFNotSet_TurnedOff = False
                        End If
                        bIsValid = Not glass.CF_TurnedOff
                    End If
                End If

                ' This is the last fallback: D190 Yes with sliding door, sub-unit sash and
                ' IsVistaLuxe, and no model or TurnedOff test.
                If Not bIsValid Then
                    bIsValid = glass.DV190_ModifyStilesandRailsAnswer = "Yes" AndAlso IsVisible(glass.D190_ModifyStilesandRails)

                    If bIsValid Then
                        If glass.CFNotSet_IsSlidingDoor Then
                            glass.CF_IsSlidingDoor = CustomCondition("IsSlidingDoor", New CustomPricingConditionParam(spm, m_iPriceBookID))
                            glass.CFNotSet_IsSlidingDoor = False
                        End If
                        bIsValid = glass.CF_IsSlidingDoor
                    End If

                    If bIsValid Then
                        If glass.CFNotSet_IsSubUnitIncludedSash Then
                            glass.CF_IsSubUnitIncludedSash = CustomCondition("IsSubUnitIncludedSash", New CustomPricingConditionParam(spm, m_iPriceBookID))
                            glass.CFNotSet_IsSubUnitIncludedSash = False
                        End If
                        bIsValid = glass.CF_IsSubUnitIncludedSash
                    End If

                    If bIsValid Then
                        If glass.CFNotSet_IsVistaLuxe Then
                            glass.CF_IsVistaLuxe = CustomCondition("IsVistaLuxe", New CustomPricingConditionParam(spm, m_iPriceBookID))
                            glass.CFNotSet_IsVistaLuxe = False
                        End If
                        bIsValid = glass.CF_IsVistaLuxe
                    End If
                End If


                ' Whichever alternative passed, the price comes from the same custom value,
                ' ReturnGardenAireStileRailPrice, evaluated against the glass container. That
                ' includes the Complementary Forgent - Wood and model-independent cases. The
                ' result replaces the Special Stiles\Rails value outright instead of scaling it.
                If bIsValid Then
                    dTemp = CustomValue("ReturnGardenAireStileRailPrice", New CustomPricingValueParam(spm, m_iPriceBookID))
                    dNewPriceMod = dTemp
                    spm.SetPriceModValue("Special Stiles\Rails", dTemp)
                    ' This history entry carries both the window index i and the sub-unit index k,
                    ' together with the glass sub-unit type, and records the "=" operator. The
                    ' last argument equals the stored value.
                    AddPricingHistory("Special Stiles\Rails", dTemp, i, k, SubUnitTypes.eGlass, -1, "=", 86256, dNewPriceMod)
                End If
            Next

            'Combo
            bIsValid = wd.QV77_HardwareAccessories_StormWindowCombinationAnswer = "Yes" AndAlso IsVisible(wd.Q77_HardwareAccessories_StormWindowCombination)
            ' An explicit Yes on a visible storm window combination question is enough by itself.
            ' Only otherwise is IsLooseCombination evaluated, so windows that answered Yes never
            ' trigger that condition.
            If Not bIsValid Then
                If wd.CFNotSet_IsLooseCombination Then
                    wd.CF_IsLooseCombination = CustomCondition("IsLooseCombination", New CustomPricingConditionParam(dgaPriceMod, m_iPriceBookID))
                    wd.CFNotSet_IsLooseCombination = False
                End If
                bIsValid = wd.CF_IsLooseCombination
            End If

            ' The combo rule runs for every window regardless of the wide-stile and glass results
            ' above. It writes only to the window container, never to sub-units.
            If bIsValid Then
                ' The custom value is evaluated against the window container and assigned as
                ' given. Any Combo value already in the container is replaced, not combined.
                dTemp = CustomValue("ReturnComboPrice", New CustomPricingValueParam(dgaPriceMod, m_iPriceBookID))
                dNewPriceMod = dTemp
                dgaPriceMod.SetPriceModValue("Combo", dTemp)
                ' The history entry uses window index i, -1 for every sub-unit field, and the "="
                ' operator. As with the glass price, the recorded new price mod equals the stored
                ' value.
                AddPricingHistory("Combo", dTemp, i, -1, -1, -1, "=", 85268, dNewPriceMod)
            End If

        Next


    End Sub
#End Region
#End Region
#End Region
#End Region


#End Region
#End Region
#End Region
#End Region


End Class
