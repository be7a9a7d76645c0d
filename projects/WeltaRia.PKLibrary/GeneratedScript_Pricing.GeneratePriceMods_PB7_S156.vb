' Drives the pricing-modifier stage of the GeneratedScript_Pricing partial class by handing one
' fixed set of inputs to a long chain of step routines. Control comes in from the caller with
' three integer counts, the wrap object, its properties and seven arrays. It passes through each
' step from S1 to S150 in turn and then goes back to the caller with no return value. Within this
' method the argument list is the only thing handed from one step to the next. That makes the
' array elements the channel through which an earlier step's output reaches a later step.
Imports ZALDETIA.Interface.BasePackageInterfaces
Imports Microsoft.VisualBasic.Strings

Partial Public Class GeneratedScript_Pricing
    Inherits NonCS_Pricing


#Region "  Pricing Logic PriceBid v7  "

    ''' <summary>
    ''' Runs the pricing-modifier steps S1 through S150 once each, in ascending order, and
    ''' passes every step the same twelve arguments unchanged. The method returns nothing, so
    ''' any result comes only from what the steps themselves change. Arrays are reference types
    ''' even when passed ByVal, so every step works on the same elements as the caller. A change
    ''' one step makes to an element of lWsInfos, lMullInfos, lWinInfos or lGaInfos, or to an
    ''' inner array of lGlassInfos, lSlabInfos or lWoodPanelInfos, is seen by every later step
    ''' and by the caller. Moving a call up or down therefore changes which steps see that
    ''' change.
    ''' </summary>
    <JitInPKCaching()> _
    Private Sub GeneratePriceMods_PB7_S156(ByVal iWindowCount As Integer, ByVal iMullCount As Integer, ByVal iWindowsetCount As Integer, ByVal oWrap As AVSAWrapping, ByVal wrapProps As WrapInfo_PB7, ByVal lWsInfos() As WindowSetInfo_PB7, ByVal lMullInfos() As MullInfo_PB7, ByVal lWinInfos() As WindowInfo_PB7, ByVal lGaInfos() As GrilleAppInfo_PB7, ByVal lGlassInfos()() As GlassInfo_PB7, ByVal lSlabInfos()() As SlabInfo_PB7, ByVal lWoodPanelInfos()() As WoodPanelInfo_PB7)
        ' runSteps is a local flag whose only job is to gate the block of step calls below. Its
        ' default of False is overwritten before it is tested, so no value from the caller or from
        ' class state reaches the test.
        Dim runSteps As Boolean
        Dim wsInfo As WindowSetInfo_PB7 = Nothing
        ' Because runSteps is set to True right before the test, the block always runs. Setting it
        ' to False here would skip all 150 steps, and the method would return with the arguments
        ' exactly as the caller passed them.
        runSteps = True
        ' This is the only branch in the method. No step call has a condition of its own, so the
        ' input values can never cause a step to be skipped here. Any decision about whether a
        ' step actually changes something has to be made inside that step.
        If runSteps Then
            ' Each step runs on the calling thread and finishes before the next one starts.
            ' There is no Try block here, so an exception from any step ends the sequence and
            ' reaches the caller. Whatever the steps that already ran have changed stays in
            ' place, because nothing here undoes it.
            GeneratePriceMods_PB7_S1(iWindowCount, iMullCount, iWindowsetCount, oWrap, wrapProps, lWsInfos, lMullInfos, lWinInfos, lGaInfos, lGlassInfos, lSlabInfos, lWoodPanelInfos)
            ' This method checks no argument for Nothing and compares no count with an array's
            ' length. A Nothing array, or a count that disagrees with its array, therefore reaches
            ' S1, S2 and every later step unchanged. Any check of that kind has to happen inside
            ' the steps or before this method is called.
            GeneratePriceMods_PB7_S2(iWindowCount, iMullCount, iWindowsetCount, oWrap, wrapProps, lWsInfos, lMullInfos, lWinInfos, lGaInfos, lGlassInfos, lSlabInfos, lWoodPanelInfos)
            ' The jagged arrays are shared at both levels. If a step stores a different inner
            ' array into a slot such as lGlassInfos(0), that replacement is an element change to
            ' the outer array. S4 and every step after it would then see the new inner array in
            ' that slot.
            GeneratePriceMods_PB7_S3(iWindowCount, iMullCount, iWindowsetCount, oWrap, wrapProps, lWsInfos, lMullInfos, lWinInfos, lGaInfos, lGlassInfos, lSlabInfos, lWoodPanelInfos)
            GeneratePriceMods_PB7_S4(iWindowCount, iMullCount, iWindowsetCount, oWrap, wrapProps, lWsInfos, lMullInfos, lWinInfos, lGaInfos, lGlassInfos, lSlabInfos, lWoodPanelInfos)
            GeneratePriceMods_PB7_S5(iWindowCount, iMullCount, iWindowsetCount, oWrap, wrapProps, lWsInfos, lMullInfos, lWinInfos, lGaInfos, lGlassInfos, lSlabInfos, lWoodPanelInfos)
            GeneratePriceMods_PB7_S6(iWindowCount, iMullCount, iWindowsetCount, oWrap, wrapProps, lWsInfos, lMullInfos, lWinInfos, lGaInfos, lGlassInfos, lSlabInfos, lWoodPanelInfos)
            GeneratePriceMods_PB7_S7(iWindowCount, iMullCount, iWindowsetCount, oWrap, wrapProps, lWsInfos, lMullInfos, lWinInfos, lGaInfos, lGlassInfos, lSlabInfos, lWoodPanelInfos)
            GeneratePriceMods_PB7_S8(iWindowCount, iMullCount, iWindowsetCount, oWrap, wrapProps, lWsInfos, lMullInfos, lWinInfos, lGaInfos, lGlassInfos, lSlabInfos, lWoodPanelInfos)
            GeneratePriceMods_PB7_S9(iWindowCount, iMullCount, iWindowsetCount, oWrap, wrapProps, lWsInfos, lMullInfos, lWinInfos, lGaInfos, lGlassInfos, lSlabInfos, lWoodPanelInfos)
            ' By the time S10 runs, the nine steps S1 through S9 have finished. Any element change
            ' they made to the shared arrays is already in place when S10 reads those arrays.
            GeneratePriceMods_PB7_S10(iWindowCount, iMullCount, iWindowsetCount, oWrap, wrapProps, lWsInfos, lMullInfos, lWinInfos, lGaInfos, lGlassInfos, lSlabInfos, lWoodPanelInfos)
            GeneratePriceMods_PB7_S11(iWindowCount, iMullCount, iWindowsetCount, oWrap, wrapProps, lWsInfos, lMullInfos, lWinInfos, lGaInfos, lGlassInfos, lSlabInfos, lWoodPanelInfos)
            GeneratePriceMods_PB7_S12(iWindowCount, iMullCount, iWindowsetCount, oWrap, wrapProps, lWsInfos, lMullInfos, lWinInfos, lGaInfos, lGlassInfos, lSlabInfos, lWoodPanelInfos)
            GeneratePriceMods_PB7_S13(iWindowCount, iMullCount, iWindowsetCount, oWrap, wrapProps, lWsInfos, lMullInfos, lWinInfos, lGaInfos, lGlassInfos, lSlabInfos, lWoodPanelInfos)
            GeneratePriceMods_PB7_S14(iWindowCount, iMullCount, iWindowsetCount, oWrap, wrapProps, lWsInfos, lMullInfos, lWinInfos, lGaInfos, lGlassInfos, lSlabInfos, lWoodPanelInfos)
            GeneratePriceMods_PB7_S15(iWindowCount, iMullCount, iWindowsetCount, oWrap, wrapProps, lWsInfos, lMullInfos, lWinInfos, lGaInfos, lGlassInfos, lSlabInfos, lWoodPanelInfos)
            GeneratePriceMods_PB7_S16(iWindowCount, iMullCount, iWindowsetCount, oWrap, wrapProps, lWsInfos, lMullInfos, lWinInfos, lGaInfos, lGlassInfos, lSlabInfos, lWoodPanelInfos)
            GeneratePriceMods_PB7_S17(iWindowCount, iMullCount, iWindowsetCount, oWrap, wrapProps, lWsInfos, lMullInfos, lWinInfos, lGaInfos, lGlassInfos, lSlabInfos, lWoodPanelInfos)
            GeneratePriceMods_PB7_S18(iWindowCount, iMullCount, iWindowsetCount, oWrap, wrapProps, lWsInfos, lMullInfos, lWinInfos, lGaInfos, lGlassInfos, lSlabInfos, lWoodPanelInfos)
            GeneratePriceMods_PB7_S19(iWindowCount, iMullCount, iWindowsetCount, oWrap, wrapProps, lWsInfos, lMullInfos, lWinInfos, lGaInfos, lGlassInfos, lSlabInfos, lWoodPanelInfos)
            ' A worked case of a failing step: if S20 throws, S1 through S19 have completed and
            ' their element changes stay in the arrays. S20 may have made part of its own changes
            ' before it threw. S21 through S150 never run, so the caller is left with the arrays
            ' as 19 or so steps shaped them.
            GeneratePriceMods_PB7_S20(iWindowCount, iMullCount, iWindowsetCount, oWrap, wrapProps, lWsInfos, lMullInfos, lWinInfos, lGaInfos, lGlassInfos, lSlabInfos, lWoodPanelInfos)
            GeneratePriceMods_PB7_S21(iWindowCount, iMullCount, iWindowsetCount, oWrap, wrapProps, lWsInfos, lMullInfos, lWinInfos, lGaInfos, lGlassInfos, lSlabInfos, lWoodPanelInfos)
            GeneratePriceMods_PB7_S22(iWindowCount, iMullCount, iWindowsetCount, oWrap, wrapProps, lWsInfos, lMullInfos, lWinInfos, lGaInfos, lGlassInfos, lSlabInfos, lWoodPanelInfos)
            GeneratePriceMods_PB7_S23(iWindowCount, iMullCount, iWindowsetCount, oWrap, wrapProps, lWsInfos, lMullInfos, lWinInfos, lGaInfos, lGlassInfos, lSlabInfos, lWoodPanelInfos)
            GeneratePriceMods_PB7_S24(iWindowCount, iMullCount, iWindowsetCount, oWrap, wrapProps, lWsInfos, lMullInfos, lWinInfos, lGaInfos, lGlassInfos, lSlabInfos, lWoodPanelInfos)
            ' oWrap and wrapProps go to every step just like the arrays. If their types are
            ' classes, a change one step makes to their members is seen by later steps, in the
            ' same way as an array element. If they are structures, each ByVal call works on a
            ' copy of this method's value instead.
            GeneratePriceMods_PB7_S25(iWindowCount, iMullCount, iWindowsetCount, oWrap, wrapProps, lWsInfos, lMullInfos, lWinInfos, lGaInfos, lGlassInfos, lSlabInfos, lWoodPanelInfos)
            GeneratePriceMods_PB7_S26(iWindowCount, iMullCount, iWindowsetCount, oWrap, wrapProps, lWsInfos, lMullInfos, lWinInfos, lGaInfos, lGlassInfos, lSlabInfos, lWoodPanelInfos)
            GeneratePriceMods_PB7_S27(iWindowCount, iMullCount, iWindowsetCount, oWrap, wrapProps, lWsInfos, lMullInfos, lWinInfos, lGaInfos, lGlassInfos, lSlabInfos, lWoodPanelInfos)
            GeneratePriceMods_PB7_S28(iWindowCount, iMullCount, iWindowsetCount, oWrap, wrapProps, lWsInfos, lMullInfos, lWinInfos, lGaInfos, lGlassInfos, lSlabInfos, lWoodPanelInfos)
            GeneratePriceMods_PB7_S29(iWindowCount, iMullCount, iWindowsetCount, oWrap, wrapProps, lWsInfos, lMullInfos, lWinInfos, lGaInfos, lGlassInfos, lSlabInfos, lWoodPanelInfos)
            ' The twelve arguments are positional, so each step's parameter order has to match
            ' this list exactly. Swapping lWinInfos and lWsInfos would fail to compile because
            ' their types differ. Swapping iWindowCount and iMullCount, both Integer, would
            ' compile and quietly give a step the wrong counts.
            GeneratePriceMods_PB7_S30(iWindowCount, iMullCount, iWindowsetCount, oWrap, wrapProps, lWsInfos, lMullInfos, lWinInfos, lGaInfos, lGlassInfos, lSlabInfos, lWoodPanelInfos)
            GeneratePriceMods_PB7_S31(iWindowCount, iMullCount, iWindowsetCount, oWrap, wrapProps, lWsInfos, lMullInfos, lWinInfos, lGaInfos, lGlassInfos, lSlabInfos, lWoodPanelInfos)
            GeneratePriceMods_PB7_S32(iWindowCount, iMullCount, iWindowsetCount, oWrap, wrapProps, lWsInfos, lMullInfos, lWinInfos, lGaInfos, lGlassInfos, lSlabInfos, lWoodPanelInfos)
            GeneratePriceMods_PB7_S33(iWindowCount, iMullCount, iWindowsetCount, oWrap, wrapProps, lWsInfos, lMullInfos, lWinInfos, lGaInfos, lGlassInfos, lSlabInfos, lWoodPanelInfos)
            GeneratePriceMods_PB7_S34(iWindowCount, iMullCount, iWindowsetCount, oWrap, wrapProps, lWsInfos, lMullInfos, lWinInfos, lGaInfos, lGlassInfos, lSlabInfos, lWoodPanelInfos)
            GeneratePriceMods_PB7_S35(iWindowCount, iMullCount, iWindowsetCount, oWrap, wrapProps, lWsInfos, lMullInfos, lWinInfos, lGaInfos, lGlassInfos, lSlabInfos, lWoodPanelInfos)
            GeneratePriceMods_PB7_S36(iWindowCount, iMullCount, iWindowsetCount, oWrap, wrapProps, lWsInfos, lMullInfos, lWinInfos, lGaInfos, lGlassInfos, lSlabInfos, lWoodPanelInfos)
            GeneratePriceMods_PB7_S37(iWindowCount, iMullCount, iWindowsetCount, oWrap, wrapProps, lWsInfos, lMullInfos, lWinInfos, lGaInfos, lGlassInfos, lSlabInfos, lWoodPanelInfos)
            GeneratePriceMods_PB7_S38(iWindowCount, iMullCount, iWindowsetCount, oWrap, wrapProps, lWsInfos, lMullInfos, lWinInfos, lGaInfos, lGlassInfos, lSlabInfos, lWoodPanelInfos)
            GeneratePriceMods_PB7_S39(iWindowCount, iMullCount, iWindowsetCount, oWrap, wrapProps, lWsInfos, lMullInfos, lWinInfos, lGaInfos, lGlassInfos, lSlabInfos, lWoodPanelInfos)
            GeneratePriceMods_PB7_S40(iWindowCount, iMullCount, iWindowsetCount, oWrap, wrapProps, lWsInfos, lMullInfos, lWinInfos, lGaInfos, lGlassInfos, lSlabInfos, lWoodPanelInfos)
            GeneratePriceMods_PB7_S41(iWindowCount, iMullCount, iWindowsetCount, oWrap, wrapProps, lWsInfos, lMullInfos, lWinInfos, lGaInfos, lGlassInfos, lSlabInfos, lWoodPanelInfos)
            GeneratePriceMods_PB7_S42(iWindowCount, iMullCount, iWindowsetCount, oWrap, wrapProps, lWsInfos, lMullInfos, lWinInfos, lGaInfos, lGlassInfos, lSlabInfos, lWoodPanelInfos)
            GeneratePriceMods_PB7_S43(iWindowCount, iMullCount, iWindowsetCount, oWrap, wrapProps, lWsInfos, lMullInfos, lWinInfos, lGaInfos, lGlassInfos, lSlabInfos, lWoodPanelInfos)
            GeneratePriceMods_PB7_S44(iWindowCount, iMullCount, iWindowsetCount, oWrap, wrapProps, lWsInfos, lMullInfos, lWinInfos, lGaInfos, lGlassInfos, lSlabInfos, lWoodPanelInfos)
            ' S75 sits in the middle of the chain. The 74 steps before it have already applied
            ' their changes, and the 75 steps from S76 to S150 still run on whatever S75 leaves
            ' behind.
            GeneratePriceMods_PB7_S45(iWindowCount, iMullCount, iWindowsetCount, oWrap, wrapProps, lWsInfos, lMullInfos, lWinInfos, lGaInfos, lGlassInfos, lSlabInfos, lWoodPanelInfos)
            GeneratePriceMods_PB7_S46(iWindowCount, iMullCount, iWindowsetCount, oWrap, wrapProps, lWsInfos, lMullInfos, lWinInfos, lGaInfos, lGlassInfos, lSlabInfos, lWoodPanelInfos)
            GeneratePriceMods_PB7_S47(iWindowCount, iMullCount, iWindowsetCount, oWrap, wrapProps, lWsInfos, lMullInfos, lWinInfos, lGaInfos, lGlassInfos, lSlabInfos, lWoodPanelInfos)
            GeneratePriceMods_PB7_S48(iWindowCount, iMullCount, iWindowsetCount, oWrap, wrapProps, lWsInfos, lMullInfos, lWinInfos, lGaInfos, lGlassInfos, lSlabInfos, lWoodPanelInfos)
            GeneratePriceMods_PB7_S49(iWindowCount, iMullCount, iWindowsetCount, oWrap, wrapProps, lWsInfos, lMullInfos, lWinInfos, lGaInfos, lGlassInfos, lSlabInfos, lWoodPanelInfos)
            ' Removing a call changes what every later step starts from. For example, without the
            ' S80 call, S81 through S150 would work on the arrays exactly as S79 left them.
            GeneratePriceMods_PB7_S50(iWindowCount, iMullCount, iWindowsetCount, oWrap, wrapProps, lWsInfos, lMullInfos, lWinInfos, lGaInfos, lGlassInfos, lSlabInfos, lWoodPanelInfos)
            GeneratePriceMods_PB7_S51(iWindowCount, iMullCount, iWindowsetCount, oWrap, wrapProps, lWsInfos, lMullInfos, lWinInfos, lGaInfos, lGlassInfos, lSlabInfos, lWoodPanelInfos)
            GeneratePriceMods_PB7_S52(iWindowCount, iMullCount, iWindowsetCount, oWrap, wrapProps, lWsInfos, lMullInfos, lWinInfos, lGaInfos, lGlassInfos, lSlabInfos, lWoodPanelInfos)
            GeneratePriceMods_PB7_S53(iWindowCount, iMullCount, iWindowsetCount, oWrap, wrapProps, lWsInfos, lMullInfos, lWinInfos, lGaInfos, lGlassInfos, lSlabInfos, lWoodPanelInfos)
            GeneratePriceMods_PB7_S54(iWindowCount, iMullCount, iWindowsetCount, oWrap, wrapProps, lWsInfos, lMullInfos, lWinInfos, lGaInfos, lGlassInfos, lSlabInfos, lWoodPanelInfos)
            GeneratePriceMods_PB7_S55(iWindowCount, iMullCount, iWindowsetCount, oWrap, wrapProps, lWsInfos, lMullInfos, lWinInfos, lGaInfos, lGlassInfos, lSlabInfos, lWoodPanelInfos)
            GeneratePriceMods_PB7_S56(iWindowCount, iMullCount, iWindowsetCount, oWrap, wrapProps, lWsInfos, lMullInfos, lWinInfos, lGaInfos, lGlassInfos, lSlabInfos, lWoodPanelInfos)
            GeneratePriceMods_PB7_S57(iWindowCount, iMullCount, iWindowsetCount, oWrap, wrapProps, lWsInfos, lMullInfos, lWinInfos, lGaInfos, lGlassInfos, lSlabInfos, lWoodPanelInfos)
            GeneratePriceMods_PB7_S58(iWindowCount, iMullCount, iWindowsetCount, oWrap, wrapProps, lWsInfos, lMullInfos, lWinInfos, lGaInfos, lGlassInfos, lSlabInfos, lWoodPanelInfos)
            GeneratePriceMods_PB7_S59(iWindowCount, iMullCount, iWindowsetCount, oWrap, wrapProps, lWsInfos, lMullInfos, lWinInfos, lGaInfos, lGlassInfos, lSlabInfos, lWoodPanelInfos)
            GeneratePriceMods_PB7_S60(iWindowCount, iMullCount, iWindowsetCount, oWrap, wrapProps, lWsInfos, lMullInfos, lWinInfos, lGaInfos, lGlassInfos, lSlabInfos, lWoodPanelInfos)
            GeneratePriceMods_PB7_S61(iWindowCount, iMullCount, iWindowsetCount, oWrap, wrapProps, lWsInfos, lMullInfos, lWinInfos, lGaInfos, lGlassInfos, lSlabInfos, lWoodPanelInfos)
            GeneratePriceMods_PB7_S62(iWindowCount, iMullCount, iWindowsetCount, oWrap, wrapProps, lWsInfos, lMullInfos, lWinInfos, lGaInfos, lGlassInfos, lSlabInfos, lWoodPanelInfos)
            GeneratePriceMods_PB7_S63(iWindowCount, iMullCount, iWindowsetCount, oWrap, wrapProps, lWsInfos, lMullInfos, lWinInfos, lGaInfos, lGlassInfos, lSlabInfos, lWoodPanelInfos)
            GeneratePriceMods_PB7_S64(iWindowCount, iMullCount, iWindowsetCount, oWrap, wrapProps, lWsInfos, lMullInfos, lWinInfos, lGaInfos, lGlassInfos, lSlabInfos, lWoodPanelInfos)
            GeneratePriceMods_PB7_S65(iWindowCount, iMullCount, iWindowsetCount, oWrap, wrapProps, lWsInfos, lMullInfos, lWinInfos, lGaInfos, lGlassInfos, lSlabInfos, lWoodPanelInfos)
            GeneratePriceMods_PB7_S66(iWindowCount, iMullCount, iWindowsetCount, oWrap, wrapProps, lWsInfos, lMullInfos, lWinInfos, lGaInfos, lGlassInfos, lSlabInfos, lWoodPanelInfos)
            GeneratePriceMods_PB7_S67(iWindowCount, iMullCount, iWindowsetCount, oWrap, wrapProps, lWsInfos, lMullInfos, lWinInfos, lGaInfos, lGlassInfos, lSlabInfos, lWoodPanelInfos)
            GeneratePriceMods_PB7_S68(iWindowCount, iMullCount, iWindowsetCount, oWrap, wrapProps, lWsInfos, lMullInfos, lWinInfos, lGaInfos, lGlassInfos, lSlabInfos, lWoodPanelInfos)
            GeneratePriceMods_PB7_S69(iWindowCount, iMullCount, iWindowsetCount, oWrap, wrapProps, lWsInfos, lMullInfos, lWinInfos, lGaInfos, lGlassInfos, lSlabInfos, lWoodPanelInfos)
            ' This method never assigns to iWindowCount, iMullCount or iWindowsetCount. Each step
            ' therefore receives the caller's values, unless a step takes one of them ByRef and
            ' changes it. In that case, the steps after it in this method would get the changed
            ' value, but the caller would not.
            GeneratePriceMods_PB7_S70(iWindowCount, iMullCount, iWindowsetCount, oWrap, wrapProps, lWsInfos, lMullInfos, lWinInfos, lGaInfos, lGlassInfos, lSlabInfos, lWoodPanelInfos)
            GeneratePriceMods_PB7_S71(iWindowCount, iMullCount, iWindowsetCount, oWrap, wrapProps, lWsInfos, lMullInfos, lWinInfos, lGaInfos, lGlassInfos, lSlabInfos, lWoodPanelInfos)
            GeneratePriceMods_PB7_S72(iWindowCount, iMullCount, iWindowsetCount, oWrap, wrapProps, lWsInfos, lMullInfos, lWinInfos, lGaInfos, lGlassInfos, lSlabInfos, lWoodPanelInfos)
            GeneratePriceMods_PB7_S73(iWindowCount, iMullCount, iWindowsetCount, oWrap, wrapProps, lWsInfos, lMullInfos, lWinInfos, lGaInfos, lGlassInfos, lSlabInfos, lWoodPanelInfos)
            GeneratePriceMods_PB7_S74(iWindowCount, iMullCount, iWindowsetCount, oWrap, wrapProps, lWsInfos, lMullInfos, lWinInfos, lGaInfos, lGlassInfos, lSlabInfos, lWoodPanelInfos)
            GeneratePriceMods_PB7_S75(iWindowCount, iMullCount, iWindowsetCount, oWrap, wrapProps, lWsInfos, lMullInfos, lWinInfos, lGaInfos, lGlassInfos, lSlabInfos, lWoodPanelInfos)
            GeneratePriceMods_PB7_S76(iWindowCount, iMullCount, iWindowsetCount, oWrap, wrapProps, lWsInfos, lMullInfos, lWinInfos, lGaInfos, lGlassInfos, lSlabInfos, lWoodPanelInfos)
            GeneratePriceMods_PB7_S77(iWindowCount, iMullCount, iWindowsetCount, oWrap, wrapProps, lWsInfos, lMullInfos, lWinInfos, lGaInfos, lGlassInfos, lSlabInfos, lWoodPanelInfos)
            GeneratePriceMods_PB7_S78(iWindowCount, iMullCount, iWindowsetCount, oWrap, wrapProps, lWsInfos, lMullInfos, lWinInfos, lGaInfos, lGlassInfos, lSlabInfos, lWoodPanelInfos)
            GeneratePriceMods_PB7_S79(iWindowCount, iMullCount, iWindowsetCount, oWrap, wrapProps, lWsInfos, lMullInfos, lWinInfos, lGaInfos, lGlassInfos, lSlabInfos, lWoodPanelInfos)
            ' Nothing here copies the arrays before the steps run. A caller that still needs the
            ' values from before the modifiers were applied has to keep its own copy before it
            ' calls this method.
            GeneratePriceMods_PB7_S80(iWindowCount, iMullCount, iWindowsetCount, oWrap, wrapProps, lWsInfos, lMullInfos, lWinInfos, lGaInfos, lGlassInfos, lSlabInfos, lWoodPanelInfos)
            GeneratePriceMods_PB7_S81(iWindowCount, iMullCount, iWindowsetCount, oWrap, wrapProps, lWsInfos, lMullInfos, lWinInfos, lGaInfos, lGlassInfos, lSlabInfos, lWoodPanelInfos)
            GeneratePriceMods_PB7_S82(iWindowCount, iMullCount, iWindowsetCount, oWrap, wrapProps, lWsInfos, lMullInfos, lWinInfos, lGaInfos, lGlassInfos, lSlabInfos, lWoodPanelInfos)
            GeneratePriceMods_PB7_S83(iWindowCount, iMullCount, iWindowsetCount, oWrap, wrapProps, lWsInfos, lMullInfos, lWinInfos, lGaInfos, lGlassInfos, lSlabInfos, lWoodPanelInfos)
            GeneratePriceMods_PB7_S84(iWindowCount, iMullCount, iWindowsetCount, oWrap, wrapProps, lWsInfos, lMullInfos, lWinInfos, lGaInfos, lGlassInfos, lSlabInfos, lWoodPanelInfos)
            GeneratePriceMods_PB7_S85(iWindowCount, iMullCount, iWindowsetCount, oWrap, wrapProps, lWsInfos, lMullInfos, lWinInfos, lGaInfos, lGlassInfos, lSlabInfos, lWoodPanelInfos)
            GeneratePriceMods_PB7_S86(iWindowCount, iMullCount, iWindowsetCount, oWrap, wrapProps, lWsInfos, lMullInfos, lWinInfos, lGaInfos, lGlassInfos, lSlabInfos, lWoodPanelInfos)
            GeneratePriceMods_PB7_S87(iWindowCount, iMullCount, iWindowsetCount, oWrap, wrapProps, lWsInfos, lMullInfos, lWinInfos, lGaInfos, lGlassInfos, lSlabInfos, lWoodPanelInfos)
            GeneratePriceMods_PB7_S88(iWindowCount, iMullCount, iWindowsetCount, oWrap, wrapProps, lWsInfos, lMullInfos, lWinInfos, lGaInfos, lGlassInfos, lSlabInfos, lWoodPanelInfos)
            GeneratePriceMods_PB7_S89(iWindowCount, iMullCount, iWindowsetCount, oWrap, wrapProps, lWsInfos, lMullInfos, lWinInfos, lGaInfos, lGlassInfos, lSlabInfos, lWoodPanelInfos)
            ' No call here depends on an array's length or on a count being above zero. An empty
            ' array or a count of zero is passed to all 150 steps like any other value, and what
            ' that leads to is decided inside each step.
            GeneratePriceMods_PB7_S90(iWindowCount, iMullCount, iWindowsetCount, oWrap, wrapProps, lWsInfos, lMullInfos, lWinInfos, lGaInfos, lGlassInfos, lSlabInfos, lWoodPanelInfos)
            GeneratePriceMods_PB7_S91(iWindowCount, iMullCount, iWindowsetCount, oWrap, wrapProps, lWsInfos, lMullInfos, lWinInfos, lGaInfos, lGlassInfos, lSlabInfos, lWoodPanelInfos)
            GeneratePriceMods_PB7_S92(iWindowCount, iMullCount, iWindowsetCount, oWrap, wrapProps, lWsInfos, lMullInfos, lWinInfos, lGaInfos, lGlassInfos, lSlabInfos, lWoodPanelInfos)
            GeneratePriceMods_PB7_S93(iWindowCount, iMullCount, iWindowsetCount, oWrap, wrapProps, lWsInfos, lMullInfos, lWinInfos, lGaInfos, lGlassInfos, lSlabInfos, lWoodPanelInfos)
            GeneratePriceMods_PB7_S94(iWindowCount, iMullCount, iWindowsetCount, oWrap, wrapProps, lWsInfos, lMullInfos, lWinInfos, lGaInfos, lGlassInfos, lSlabInfos, lWoodPanelInfos)
            GeneratePriceMods_PB7_S95(iWindowCount, iMullCount, iWindowsetCount, oWrap, wrapProps, lWsInfos, lMullInfos, lWinInfos, lGaInfos, lGlassInfos, lSlabInfos, lWoodPanelInfos)
            GeneratePriceMods_PB7_S96(iWindowCount, iMullCount, iWindowsetCount, oWrap, wrapProps, lWsInfos, lMullInfos, lWinInfos, lGaInfos, lGlassInfos, lSlabInfos, lWoodPanelInfos)
            GeneratePriceMods_PB7_S97(iWindowCount, iMullCount, iWindowsetCount, oWrap, wrapProps, lWsInfos, lMullInfos, lWinInfos, lGaInfos, lGlassInfos, lSlabInfos, lWoodPanelInfos)
            GeneratePriceMods_PB7_S98(iWindowCount, iMullCount, iWindowsetCount, oWrap, wrapProps, lWsInfos, lMullInfos, lWinInfos, lGaInfos, lGlassInfos, lSlabInfos, lWoodPanelInfos)
            GeneratePriceMods_PB7_S99(iWindowCount, iMullCount, iWindowsetCount, oWrap, wrapProps, lWsInfos, lMullInfos, lWinInfos, lGaInfos, lGlassInfos, lSlabInfos, lWoodPanelInfos)
            GeneratePriceMods_PB7_S100(iWindowCount, iMullCount, iWindowsetCount, oWrap, wrapProps, lWsInfos, lMullInfos, lWinInfos, lGaInfos, lGlassInfos, lSlabInfos, lWoodPanelInfos)
            GeneratePriceMods_PB7_S101(iWindowCount, iMullCount, iWindowsetCount, oWrap, wrapProps, lWsInfos, lMullInfos, lWinInfos, lGaInfos, lGlassInfos, lSlabInfos, lWoodPanelInfos)
            GeneratePriceMods_PB7_S102(iWindowCount, iMullCount, iWindowsetCount, oWrap, wrapProps, lWsInfos, lMullInfos, lWinInfos, lGaInfos, lGlassInfos, lSlabInfos, lWoodPanelInfos)
            GeneratePriceMods_PB7_S103(iWindowCount, iMullCount, iWindowsetCount, oWrap, wrapProps, lWsInfos, lMullInfos, lWinInfos, lGaInfos, lGlassInfos, lSlabInfos, lWoodPanelInfos)
            GeneratePriceMods_PB7_S104(iWindowCount, iMullCount, iWindowsetCount, oWrap, wrapProps, lWsInfos, lMullInfos, lWinInfos, lGaInfos, lGlassInfos, lSlabInfos, lWoodPanelInfos)
            GeneratePriceMods_PB7_S105(iWindowCount, iMullCount, iWindowsetCount, oWrap, wrapProps, lWsInfos, lMullInfos, lWinInfos, lGaInfos, lGlassInfos, lSlabInfos, lWoodPanelInfos)
            GeneratePriceMods_PB7_S106(iWindowCount, iMullCount, iWindowsetCount, oWrap, wrapProps, lWsInfos, lMullInfos, lWinInfos, lGaInfos, lGlassInfos, lSlabInfos, lWoodPanelInfos)
            GeneratePriceMods_PB7_S107(iWindowCount, iMullCount, iWindowsetCount, oWrap, wrapProps, lWsInfos, lMullInfos, lWinInfos, lGaInfos, lGlassInfos, lSlabInfos, lWoodPanelInfos)
            GeneratePriceMods_PB7_S108(iWindowCount, iMullCount, iWindowsetCount, oWrap, wrapProps, lWsInfos, lMullInfos, lWinInfos, lGaInfos, lGlassInfos, lSlabInfos, lWoodPanelInfos)
            GeneratePriceMods_PB7_S109(iWindowCount, iMullCount, iWindowsetCount, oWrap, wrapProps, lWsInfos, lMullInfos, lWinInfos, lGaInfos, lGlassInfos, lSlabInfos, lWoodPanelInfos)
            ' Calling this method a second time on the same arrays runs all 150 steps again,
            ' starting from the state the first run left behind. Any step that adds to a value,
            ' rather than setting it outright, would then apply its change twice.
            GeneratePriceMods_PB7_S110(iWindowCount, iMullCount, iWindowsetCount, oWrap, wrapProps, lWsInfos, lMullInfos, lWinInfos, lGaInfos, lGlassInfos, lSlabInfos, lWoodPanelInfos)
            GeneratePriceMods_PB7_S111(iWindowCount, iMullCount, iWindowsetCount, oWrap, wrapProps, lWsInfos, lMullInfos, lWinInfos, lGaInfos, lGlassInfos, lSlabInfos, lWoodPanelInfos)
            GeneratePriceMods_PB7_S112(iWindowCount, iMullCount, iWindowsetCount, oWrap, wrapProps, lWsInfos, lMullInfos, lWinInfos, lGaInfos, lGlassInfos, lSlabInfos, lWoodPanelInfos)
            GeneratePriceMods_PB7_S113(iWindowCount, iMullCount, iWindowsetCount, oWrap, wrapProps, lWsInfos, lMullInfos, lWinInfos, lGaInfos, lGlassInfos, lSlabInfos, lWoodPanelInfos)
            GeneratePriceMods_PB7_S114(iWindowCount, iMullCount, iWindowsetCount, oWrap, wrapProps, lWsInfos, lMullInfos, lWinInfos, lGaInfos, lGlassInfos, lSlabInfos, lWoodPanelInfos)
            GeneratePriceMods_PB7_S115(iWindowCount, iMullCount, iWindowsetCount, oWrap, wrapProps, lWsInfos, lMullInfos, lWinInfos, lGaInfos, lGlassInfos, lSlabInfos, lWoodPanelInfos)
            GeneratePriceMods_PB7_S116(iWindowCount, iMullCount, iWindowsetCount, oWrap, wrapProps, lWsInfos, lMullInfos, lWinInfos, lGaInfos, lGlassInfos, lSlabInfos, lWoodPanelInfos)
            GeneratePriceMods_PB7_S117(iWindowCount, iMullCount, iWindowsetCount, oWrap, wrapProps, lWsInfos, lMullInfos, lWinInfos, lGaInfos, lGlassInfos, lSlabInfos, lWoodPanelInfos)
            GeneratePriceMods_PB7_S118(iWindowCount, iMullCount, iWindowsetCount, oWrap, wrapProps, lWsInfos, lMullInfos, lWinInfos, lGaInfos, lGlassInfos, lSlabInfos, lWoodPanelInfos)
            GeneratePriceMods_PB7_S119(iWindowCount, iMullCount, iWindowsetCount, oWrap, wrapProps, lWsInfos, lMullInfos, lWinInfos, lGaInfos, lGlassInfos, lSlabInfos, lWoodPanelInfos)
            ' S120 is the 120th step. When it runs it sees the results of the 119 steps before it,
            ' and the 30 steps after it, S121 through S150, can still change anything it leaves
            ' behind.
            GeneratePriceMods_PB7_S120(iWindowCount, iMullCount, iWindowsetCount, oWrap, wrapProps, lWsInfos, lMullInfos, lWinInfos, lGaInfos, lGlassInfos, lSlabInfos, lWoodPanelInfos)
            GeneratePriceMods_PB7_S121(iWindowCount, iMullCount, iWindowsetCount, oWrap, wrapProps, lWsInfos, lMullInfos, lWinInfos, lGaInfos, lGlassInfos, lSlabInfos, lWoodPanelInfos)
            GeneratePriceMods_PB7_S122(iWindowCount, iMullCount, iWindowsetCount, oWrap, wrapProps, lWsInfos, lMullInfos, lWinInfos, lGaInfos, lGlassInfos, lSlabInfos, lWoodPanelInfos)
            GeneratePriceMods_PB7_S123(iWindowCount, iMullCount, iWindowsetCount, oWrap, wrapProps, lWsInfos, lMullInfos, lWinInfos, lGaInfos, lGlassInfos, lSlabInfos, lWoodPanelInfos)
            GeneratePriceMods_PB7_S124(iWindowCount, iMullCount, iWindowsetCount, oWrap, wrapProps, lWsInfos, lMullInfos, lWinInfos, lGaInfos, lGlassInfos, lSlabInfos, lWoodPanelInfos)
            GeneratePriceMods_PB7_S125(iWindowCount, iMullCount, iWindowsetCount, oWrap, wrapProps, lWsInfos, lMullInfos, lWinInfos, lGaInfos, lGlassInfos, lSlabInfos, lWoodPanelInfos)
            GeneratePriceMods_PB7_S126(iWindowCount, iMullCount, iWindowsetCount, oWrap, wrapProps, lWsInfos, lMullInfos, lWinInfos, lGaInfos, lGlassInfos, lSlabInfos, lWoodPanelInfos)
            GeneratePriceMods_PB7_S127(iWindowCount, iMullCount, iWindowsetCount, oWrap, wrapProps, lWsInfos, lMullInfos, lWinInfos, lGaInfos, lGlassInfos, lSlabInfos, lWoodPanelInfos)
            GeneratePriceMods_PB7_S128(iWindowCount, iMullCount, iWindowsetCount, oWrap, wrapProps, lWsInfos, lMullInfos, lWinInfos, lGaInfos, lGlassInfos, lSlabInfos, lWoodPanelInfos)
            GeneratePriceMods_PB7_S129(iWindowCount, iMullCount, iWindowsetCount, oWrap, wrapProps, lWsInfos, lMullInfos, lWinInfos, lGaInfos, lGlassInfos, lSlabInfos, lWoodPanelInfos)
            GeneratePriceMods_PB7_S130(iWindowCount, iMullCount, iWindowsetCount, oWrap, wrapProps, lWsInfos, lMullInfos, lWinInfos, lGaInfos, lGlassInfos, lSlabInfos, lWoodPanelInfos)
            GeneratePriceMods_PB7_S131(iWindowCount, iMullCount, iWindowsetCount, oWrap, wrapProps, lWsInfos, lMullInfos, lWinInfos, lGaInfos, lGlassInfos, lSlabInfos, lWoodPanelInfos)
            GeneratePriceMods_PB7_S132(iWindowCount, iMullCount, iWindowsetCount, oWrap, wrapProps, lWsInfos, lMullInfos, lWinInfos, lGaInfos, lGlassInfos, lSlabInfos, lWoodPanelInfos)
            GeneratePriceMods_PB7_S133(iWindowCount, iMullCount, iWindowsetCount, oWrap, wrapProps, lWsInfos, lMullInfos, lWinInfos, lGaInfos, lGlassInfos, lSlabInfos, lWoodPanelInfos)
            GeneratePriceMods_PB7_S134(iWindowCount, iMullCount, iWindowsetCount, oWrap, wrapProps, lWsInfos, lMullInfos, lWinInfos, lGaInfos, lGlassInfos, lSlabInfos, lWoodPanelInfos)
            GeneratePriceMods_PB7_S135(iWindowCount, iMullCount, iWindowsetCount, oWrap, wrapProps, lWsInfos, lMullInfos, lWinInfos, lGaInfos, lGlassInfos, lSlabInfos, lWoodPanelInfos)
            GeneratePriceMods_PB7_S136(iWindowCount, iMullCount, iWindowsetCount, oWrap, wrapProps, lWsInfos, lMullInfos, lWinInfos, lGaInfos, lGlassInfos, lSlabInfos, lWoodPanelInfos)
            GeneratePriceMods_PB7_S137(iWindowCount, iMullCount, iWindowsetCount, oWrap, wrapProps, lWsInfos, lMullInfos, lWinInfos, lGaInfos, lGlassInfos, lSlabInfos, lWoodPanelInfos)
            GeneratePriceMods_PB7_S138(iWindowCount, iMullCount, iWindowsetCount, oWrap, wrapProps, lWsInfos, lMullInfos, lWinInfos, lGaInfos, lGlassInfos, lSlabInfos, lWoodPanelInfos)
            GeneratePriceMods_PB7_S139(iWindowCount, iMullCount, iWindowsetCount, oWrap, wrapProps, lWsInfos, lMullInfos, lWinInfos, lGaInfos, lGlassInfos, lSlabInfos, lWoodPanelInfos)
            ' After S140 only ten steps remain, S141 through S150. An element change made at this
            ' point can still be overwritten by any of them before the method returns.
            GeneratePriceMods_PB7_S140(iWindowCount, iMullCount, iWindowsetCount, oWrap, wrapProps, lWsInfos, lMullInfos, lWinInfos, lGaInfos, lGlassInfos, lSlabInfos, lWoodPanelInfos)
            GeneratePriceMods_PB7_S141(iWindowCount, iMullCount, iWindowsetCount, oWrap, wrapProps, lWsInfos, lMullInfos, lWinInfos, lGaInfos, lGlassInfos, lSlabInfos, lWoodPanelInfos)
            GeneratePriceMods_PB7_S142(iWindowCount, iMullCount, iWindowsetCount, oWrap, wrapProps, lWsInfos, lMullInfos, lWinInfos, lGaInfos, lGlassInfos, lSlabInfos, lWoodPanelInfos)
            GeneratePriceMods_PB7_S143(iWindowCount, iMullCount, iWindowsetCount, oWrap, wrapProps, lWsInfos, lMullInfos, lWinInfos, lGaInfos, lGlassInfos, lSlabInfos, lWoodPanelInfos)
            GeneratePriceMods_PB7_S144(iWindowCount, iMullCount, iWindowsetCount, oWrap, wrapProps, lWsInfos, lMullInfos, lWinInfos, lGaInfos, lGlassInfos, lSlabInfos, lWoodPanelInfos)
            GeneratePriceMods_PB7_S145(iWindowCount, iMullCount, iWindowsetCount, oWrap, wrapProps, lWsInfos, lMullInfos, lWinInfos, lGaInfos, lGlassInfos, lSlabInfos, lWoodPanelInfos)
            GeneratePriceMods_PB7_S146(iWindowCount, iMullCount, iWindowsetCount, oWrap, wrapProps, lWsInfos, lMullInfos, lWinInfos, lGaInfos, lGlassInfos, lSlabInfos, lWoodPanelInfos)
            GeneratePriceMods_PB7_S147(iWindowCount, iMullCount, iWindowsetCount, oWrap, wrapProps, lWsInfos, lMullInfos, lWinInfos, lGaInfos, lGlassInfos, lSlabInfos, lWoodPanelInfos)
            GeneratePriceMods_PB7_S148(iWindowCount, iMullCount, iWindowsetCount, oWrap, wrapProps, lWsInfos, lMullInfos, lWinInfos, lGaInfos, lGlassInfos, lSlabInfos, lWoodPanelInfos)
            ' S149 runs next to last. Only S150 runs after it, so a value S149 sets reaches the
            ' caller unchanged unless S150 changes the same element.
            GeneratePriceMods_PB7_S149(iWindowCount, iMullCount, iWindowsetCount, oWrap, wrapProps, lWsInfos, lMullInfos, lWinInfos, lGaInfos, lGlassInfos, lSlabInfos, lWoodPanelInfos)
            ' This is the last step to run, so its changes are the final ones made before the
            ' method returns. A step added after this line would see the changes from all 150
            ' steps above it.
            GeneratePriceMods_PB7_S150(iWindowCount, iMullCount, iWindowsetCount, oWrap, wrapProps, lWsInfos, lMullInfos, lWinInfos, lGaInfos, lGlassInfos, lSlabInfos, lWoodPanelInfos)
        End If
    End Sub

#End Region

End Class
