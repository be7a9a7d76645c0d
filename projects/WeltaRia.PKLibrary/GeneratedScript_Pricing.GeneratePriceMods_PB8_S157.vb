' Option Strict Off lets implicit narrowing conversions and late-bound calls compile. The file
' adds one Private method to the partial class GeneratedScript_Pricing, which inherits
' WeltaRia.PKLibrary.NonCS_Pricing. That method runs a fixed run of price-modifier stage methods,
' S1 to S150, for a single pricing pass. Control goes straight down from the first stage to the
' last with no branching between them. The stages pass work to one another only through the
' window-set, mull, window, grille, glass, slab and wood-panel arrays and the two wrapping objects
' the caller supplies.
Option Strict Off
Option Explicit On

Imports ZALDETIA.Protocols
Imports ZALDETIA.ProtocolsX
Imports ZALDETIA.ProtocolEngine
Imports ZALDETIA.Protocols.Physical
Imports ZALDETIA.Protocols.TCP
Imports ZALDETIA.Protocols.UDP
Imports ZALDETIA.ProtocolDrivers
Imports ZALDETIA.ServicesManager
Imports ZALDETIA.Services
Imports ZALDETIA.Services.UserInterface
Imports ZALDETIA.Services.EDM
Imports ZALDETIA.Services.Databases
Imports ZALDETIA.Services.VBA
Imports ZALDETIA.Services.COM
Imports ZALDETIA.Services.COM.Merlin
Imports ZALDETIA.Services.COM.Manufacturing
Imports ZALDETIA.Services.Autodialer
Imports ZALDETIA.ServicesX
Imports ZALDETIA.ApplicationsX
Imports ZALDETIA.ApplicationsX.ParadigmPlusX
Imports ZALDETIA.ApplicationsX.Web
Imports ZALDETIA.Services.AVSA
Imports ZALDETIA.Services.AVSA.Interop
Imports ZALDETIA.Services.CADCodeGen
Imports ZALDETIA.DriverX
Imports ZALDETIA.ServicesX.IOX
Imports ZALDETIA.ServicesX.SignalRCore
Imports ZALDETIA.xsd.AVSAOptionsX


Partial Public Class GeneratedScript_Pricing
    Inherits WeltaRia.PKLibrary.NonCS_Pricing

    ''' <summary>
    ''' Runs the full chain of price-modifier stages, S1 through S150, against one set of inputs and
    ''' returns nothing. Any result must come from what the stages do to the shared arrays, to
    ''' oWrap, to wrapProps or to state outside this method. Every argument is forwarded unchanged
    ''' to every stage, and none of them is checked here. Any agreement between iWindowCount,
    ''' iMullCount and iWindowsetCount and the lengths of the matching arrays must be kept by the
    ''' caller or by the stages themselves. The counts are Integers passed by value, so no stage can
    ''' change the counts that the stages after it receive. An array argument that is Nothing is
    ''' handed to each stage as Nothing.
    ''' </summary>
    <WeltaRia.JitInPKCachingAttribute()> _
    Private Sub GeneratePriceMods_PB8_S157(ByVal iWindowCount As Integer, ByVal iMullCount As Integer, ByVal iWindowsetCount As Integer, ByVal oWrap As WeltaRia.AVSAWrapping, ByVal wrapProps As WrapInfo_PB8, ByVal lWsInfos() As WindowSetInfo_PB8, ByVal lMullInfos() As MullInfo_PB8, ByVal lWinInfos() As WindowInfo_PB8, ByVal lGaInfos() As GrilleAppInfo_PB8, ByVal lGlassInfos()() As GlassInfo_PB8, ByVal lSlabInfos()() As SlabInfo_PB8, ByVal lWoodPanelInfos()() As WoodPanelInfo_PB8)
      ' Dim gives bRun the Boolean default False, and the assignment below is the only thing that
      ' turns it on. Deleting that assignment, or moving it below the If, would make every call
      ' return without running any stage and without raising an error.
      Dim bRun As Boolean
      ' oWsInfo starts as Nothing. Each stage below gets the whole lWsInfos array rather than this
      ' variable, so any single window-set entry a stage works on is picked out inside that stage.
      Dim oWsInfo As WindowSetInfo_PB8 = Nothing
      ' bRun is set to True just above the test and nothing changes it in between, so the block
      ' below runs on every call. Whether the chain runs is decided only by whether this method is
      ' called.
      bRun = True
      ' There is no Try block, so an exception from any stage ends the chain at that point. Stages
      ' after the failing one do not run, and the exception reaches the caller. Element writes
      ' made by earlier stages before the exception stay in the shared arrays, so the caller may
      ' see a partly applied set of modifiers.
      If bRun Then
      ' The stages run strictly in numeric order, one after another on the calling thread. All of
      ' them receive the same array instances: passing ByVal copies only the array reference, so
      ' an element written by one stage is what every later stage reads. Reordering, inserting or
      ' removing a call can therefore change the result whenever a later stage reads what an
      ' earlier one wrote. If a stage assigns a new array to its own parameter, neither this
      ' method nor the later stages see that array. For lGlassInfos, lSlabInfos and
      ' lWoodPanelInfos the same holds one level down: the outer arrays are shared, and each inner
      ' array is shared as well.
      GeneratePriceMods_PB8_S1(iWindowCount, iMullCount, iWindowsetCount, oWrap, wrapProps, lWsInfos, lMullInfos, lWinInfos, lGaInfos, lGlassInfos, lSlabInfos, lWoodPanelInfos)
      ' Every stage call has the same twelve arguments in the same order. A stage whose signature
      ' differs in parameter order or type can still compile with Option Strict Off, through
      ' widening or late-bound conversion, so keep any new stage's signature identical to the
      ' others.
      GeneratePriceMods_PB8_S2(iWindowCount, iMullCount, iWindowsetCount, oWrap, wrapProps, lWsInfos, lMullInfos, lWinInfos, lGaInfos, lGlassInfos, lSlabInfos, lWoodPanelInfos)
      ' The stage calls are unqualified, so each name resolves to a member of
      ' GeneratedScript_Pricing, from any of its partial parts, or of the base NonCS_Pricing. A
      ' same-named member added in a derived or partial part that shadows the base one changes
      ' which code runs here.
      GeneratePriceMods_PB8_S3(iWindowCount, iMullCount, iWindowsetCount, oWrap, wrapProps, lWsInfos, lMullInfos, lWinInfos, lGaInfos, lGlassInfos, lSlabInfos, lWoodPanelInfos)
      ' Each stage is called as a statement. If a stage is a Function, its return value is thrown
      ' away here, and only what it writes into the shared arguments carries forward to the stages
      ' after it.
      GeneratePriceMods_PB8_S4(iWindowCount, iMullCount, iWindowsetCount, oWrap, wrapProps, lWsInfos, lMullInfos, lWinInfos, lGaInfos, lGlassInfos, lSlabInfos, lWoodPanelInfos)
      GeneratePriceMods_PB8_S5(iWindowCount, iMullCount, iWindowsetCount, oWrap, wrapProps, lWsInfos, lMullInfos, lWinInfos, lGaInfos, lGlassInfos, lSlabInfos, lWoodPanelInfos)
      GeneratePriceMods_PB8_S6(iWindowCount, iMullCount, iWindowsetCount, oWrap, wrapProps, lWsInfos, lMullInfos, lWinInfos, lGaInfos, lGlassInfos, lSlabInfos, lWoodPanelInfos)
      GeneratePriceMods_PB8_S7(iWindowCount, iMullCount, iWindowsetCount, oWrap, wrapProps, lWsInfos, lMullInfos, lWinInfos, lGaInfos, lGlassInfos, lSlabInfos, lWoodPanelInfos)
      ' Order is the only thing linking a writer to its readers. For example, if S10 writes
      ' lWinInfos(0) and S20 reads it, swapping those two calls makes S20 read the value from
      ' before S10's write, with no compile or runtime error to show it.
      GeneratePriceMods_PB8_S8(iWindowCount, iMullCount, iWindowsetCount, oWrap, wrapProps, lWsInfos, lMullInfos, lWinInfos, lGaInfos, lGlassInfos, lSlabInfos, lWoodPanelInfos)
      GeneratePriceMods_PB8_S9(iWindowCount, iMullCount, iWindowsetCount, oWrap, wrapProps, lWsInfos, lMullInfos, lWinInfos, lGaInfos, lGlassInfos, lSlabInfos, lWoodPanelInfos)
      GeneratePriceMods_PB8_S10(iWindowCount, iMullCount, iWindowsetCount, oWrap, wrapProps, lWsInfos, lMullInfos, lWinInfos, lGaInfos, lGlassInfos, lSlabInfos, lWoodPanelInfos)
      GeneratePriceMods_PB8_S11(iWindowCount, iMullCount, iWindowsetCount, oWrap, wrapProps, lWsInfos, lMullInfos, lWinInfos, lGaInfos, lGlassInfos, lSlabInfos, lWoodPanelInfos)
      GeneratePriceMods_PB8_S12(iWindowCount, iMullCount, iWindowsetCount, oWrap, wrapProps, lWsInfos, lMullInfos, lWinInfos, lGaInfos, lGlassInfos, lSlabInfos, lWoodPanelInfos)
      GeneratePriceMods_PB8_S13(iWindowCount, iMullCount, iWindowsetCount, oWrap, wrapProps, lWsInfos, lMullInfos, lWinInfos, lGaInfos, lGlassInfos, lSlabInfos, lWoodPanelInfos)
      GeneratePriceMods_PB8_S14(iWindowCount, iMullCount, iWindowsetCount, oWrap, wrapProps, lWsInfos, lMullInfos, lWinInfos, lGaInfos, lGlassInfos, lSlabInfos, lWoodPanelInfos)
      GeneratePriceMods_PB8_S15(iWindowCount, iMullCount, iWindowsetCount, oWrap, wrapProps, lWsInfos, lMullInfos, lWinInfos, lGaInfos, lGlassInfos, lSlabInfos, lWoodPanelInfos)
      GeneratePriceMods_PB8_S16(iWindowCount, iMullCount, iWindowsetCount, oWrap, wrapProps, lWsInfos, lMullInfos, lWinInfos, lGaInfos, lGlassInfos, lSlabInfos, lWoodPanelInfos)
      GeneratePriceMods_PB8_S17(iWindowCount, iMullCount, iWindowsetCount, oWrap, wrapProps, lWsInfos, lMullInfos, lWinInfos, lGaInfos, lGlassInfos, lSlabInfos, lWoodPanelInfos)
      ' If WrapInfo_PB8 is a Structure, each stage receives its own copy of wrapProps, and field
      ' changes made inside one stage are lost when it returns. If it is a class, every stage
      ' shares the one instance, and its changes are visible to all later stages.
      GeneratePriceMods_PB8_S18(iWindowCount, iMullCount, iWindowsetCount, oWrap, wrapProps, lWsInfos, lMullInfos, lWinInfos, lGaInfos, lGlassInfos, lSlabInfos, lWoodPanelInfos)
      GeneratePriceMods_PB8_S19(iWindowCount, iMullCount, iWindowsetCount, oWrap, wrapProps, lWsInfos, lMullInfos, lWinInfos, lGaInfos, lGlassInfos, lSlabInfos, lWoodPanelInfos)
      GeneratePriceMods_PB8_S20(iWindowCount, iMullCount, iWindowsetCount, oWrap, wrapProps, lWsInfos, lMullInfos, lWinInfos, lGaInfos, lGlassInfos, lSlabInfos, lWoodPanelInfos)
      GeneratePriceMods_PB8_S21(iWindowCount, iMullCount, iWindowsetCount, oWrap, wrapProps, lWsInfos, lMullInfos, lWinInfos, lGaInfos, lGlassInfos, lSlabInfos, lWoodPanelInfos)
      GeneratePriceMods_PB8_S22(iWindowCount, iMullCount, iWindowsetCount, oWrap, wrapProps, lWsInfos, lMullInfos, lWinInfos, lGaInfos, lGlassInfos, lSlabInfos, lWoodPanelInfos)
      GeneratePriceMods_PB8_S23(iWindowCount, iMullCount, iWindowsetCount, oWrap, wrapProps, lWsInfos, lMullInfos, lWinInfos, lGaInfos, lGlassInfos, lSlabInfos, lWoodPanelInfos)
      GeneratePriceMods_PB8_S24(iWindowCount, iMullCount, iWindowsetCount, oWrap, wrapProps, lWsInfos, lMullInfos, lWinInfos, lGaInfos, lGlassInfos, lSlabInfos, lWoodPanelInfos)
      GeneratePriceMods_PB8_S25(iWindowCount, iMullCount, iWindowsetCount, oWrap, wrapProps, lWsInfos, lMullInfos, lWinInfos, lGaInfos, lGlassInfos, lSlabInfos, lWoodPanelInfos)
      GeneratePriceMods_PB8_S26(iWindowCount, iMullCount, iWindowsetCount, oWrap, wrapProps, lWsInfos, lMullInfos, lWinInfos, lGaInfos, lGlassInfos, lSlabInfos, lWoodPanelInfos)
      GeneratePriceMods_PB8_S27(iWindowCount, iMullCount, iWindowsetCount, oWrap, wrapProps, lWsInfos, lMullInfos, lWinInfos, lGaInfos, lGlassInfos, lSlabInfos, lWoodPanelInfos)
      ' If an info element type is a Structure, a stage that writes through the array, as in
      ' lWinInfos(i).Field = v, changes the shared element in place. A stage that first copies the
      ' element into a local variable and changes only the local changes nothing that later stages
      ' see.
      GeneratePriceMods_PB8_S28(iWindowCount, iMullCount, iWindowsetCount, oWrap, wrapProps, lWsInfos, lMullInfos, lWinInfos, lGaInfos, lGlassInfos, lSlabInfos, lWoodPanelInfos)
      GeneratePriceMods_PB8_S29(iWindowCount, iMullCount, iWindowsetCount, oWrap, wrapProps, lWsInfos, lMullInfos, lWinInfos, lGaInfos, lGlassInfos, lSlabInfos, lWoodPanelInfos)
      GeneratePriceMods_PB8_S30(iWindowCount, iMullCount, iWindowsetCount, oWrap, wrapProps, lWsInfos, lMullInfos, lWinInfos, lGaInfos, lGlassInfos, lSlabInfos, lWoodPanelInfos)
      GeneratePriceMods_PB8_S31(iWindowCount, iMullCount, iWindowsetCount, oWrap, wrapProps, lWsInfos, lMullInfos, lWinInfos, lGaInfos, lGlassInfos, lSlabInfos, lWoodPanelInfos)
      GeneratePriceMods_PB8_S32(iWindowCount, iMullCount, iWindowsetCount, oWrap, wrapProps, lWsInfos, lMullInfos, lWinInfos, lGaInfos, lGlassInfos, lSlabInfos, lWoodPanelInfos)
      GeneratePriceMods_PB8_S33(iWindowCount, iMullCount, iWindowsetCount, oWrap, wrapProps, lWsInfos, lMullInfos, lWinInfos, lGaInfos, lGlassInfos, lSlabInfos, lWoodPanelInfos)
      GeneratePriceMods_PB8_S34(iWindowCount, iMullCount, iWindowsetCount, oWrap, wrapProps, lWsInfos, lMullInfos, lWinInfos, lGaInfos, lGlassInfos, lSlabInfos, lWoodPanelInfos)
      GeneratePriceMods_PB8_S35(iWindowCount, iMullCount, iWindowsetCount, oWrap, wrapProps, lWsInfos, lMullInfos, lWinInfos, lGaInfos, lGlassInfos, lSlabInfos, lWoodPanelInfos)
      GeneratePriceMods_PB8_S36(iWindowCount, iMullCount, iWindowsetCount, oWrap, wrapProps, lWsInfos, lMullInfos, lWinInfos, lGaInfos, lGlassInfos, lSlabInfos, lWoodPanelInfos)
      GeneratePriceMods_PB8_S37(iWindowCount, iMullCount, iWindowsetCount, oWrap, wrapProps, lWsInfos, lMullInfos, lWinInfos, lGaInfos, lGlassInfos, lSlabInfos, lWoodPanelInfos)
      ' lGlassInfos, lSlabInfos and lWoodPanelInfos are jagged arrays, so their inner arrays can
      ' differ in length and any inner array can be Nothing even when the outer one is not. A
      ' stage cannot assume a rectangular shape, and nothing here checks the inner arrays before
      ' passing them on.
      GeneratePriceMods_PB8_S38(iWindowCount, iMullCount, iWindowsetCount, oWrap, wrapProps, lWsInfos, lMullInfos, lWinInfos, lGaInfos, lGlassInfos, lSlabInfos, lWoodPanelInfos)
      GeneratePriceMods_PB8_S39(iWindowCount, iMullCount, iWindowsetCount, oWrap, wrapProps, lWsInfos, lMullInfos, lWinInfos, lGaInfos, lGlassInfos, lSlabInfos, lWoodPanelInfos)
      GeneratePriceMods_PB8_S40(iWindowCount, iMullCount, iWindowsetCount, oWrap, wrapProps, lWsInfos, lMullInfos, lWinInfos, lGaInfos, lGlassInfos, lSlabInfos, lWoodPanelInfos)
      GeneratePriceMods_PB8_S41(iWindowCount, iMullCount, iWindowsetCount, oWrap, wrapProps, lWsInfos, lMullInfos, lWinInfos, lGaInfos, lGlassInfos, lSlabInfos, lWoodPanelInfos)
      GeneratePriceMods_PB8_S42(iWindowCount, iMullCount, iWindowsetCount, oWrap, wrapProps, lWsInfos, lMullInfos, lWinInfos, lGaInfos, lGlassInfos, lSlabInfos, lWoodPanelInfos)
      GeneratePriceMods_PB8_S43(iWindowCount, iMullCount, iWindowsetCount, oWrap, wrapProps, lWsInfos, lMullInfos, lWinInfos, lGaInfos, lGlassInfos, lSlabInfos, lWoodPanelInfos)
      GeneratePriceMods_PB8_S44(iWindowCount, iMullCount, iWindowsetCount, oWrap, wrapProps, lWsInfos, lMullInfos, lWinInfos, lGaInfos, lGlassInfos, lSlabInfos, lWoodPanelInfos)
      GeneratePriceMods_PB8_S45(iWindowCount, iMullCount, iWindowsetCount, oWrap, wrapProps, lWsInfos, lMullInfos, lWinInfos, lGaInfos, lGlassInfos, lSlabInfos, lWoodPanelInfos)
      GeneratePriceMods_PB8_S46(iWindowCount, iMullCount, iWindowsetCount, oWrap, wrapProps, lWsInfos, lMullInfos, lWinInfos, lGaInfos, lGlassInfos, lSlabInfos, lWoodPanelInfos)
      GeneratePriceMods_PB8_S47(iWindowCount, iMullCount, iWindowsetCount, oWrap, wrapProps, lWsInfos, lMullInfos, lWinInfos, lGaInfos, lGlassInfos, lSlabInfos, lWoodPanelInfos)
      ' No lock is taken around the chain. Two concurrent calls that share any of these arrays or
      ' objects would interleave their stages' reads and writes, so the final values would depend
      ' on thread timing rather than on stage order alone.
      GeneratePriceMods_PB8_S48(iWindowCount, iMullCount, iWindowsetCount, oWrap, wrapProps, lWsInfos, lMullInfos, lWinInfos, lGaInfos, lGlassInfos, lSlabInfos, lWoodPanelInfos)
      GeneratePriceMods_PB8_S49(iWindowCount, iMullCount, iWindowsetCount, oWrap, wrapProps, lWsInfos, lMullInfos, lWinInfos, lGaInfos, lGlassInfos, lSlabInfos, lWoodPanelInfos)
      GeneratePriceMods_PB8_S50(iWindowCount, iMullCount, iWindowsetCount, oWrap, wrapProps, lWsInfos, lMullInfos, lWinInfos, lGaInfos, lGlassInfos, lSlabInfos, lWoodPanelInfos)
      GeneratePriceMods_PB8_S51(iWindowCount, iMullCount, iWindowsetCount, oWrap, wrapProps, lWsInfos, lMullInfos, lWinInfos, lGaInfos, lGlassInfos, lSlabInfos, lWoodPanelInfos)
      GeneratePriceMods_PB8_S52(iWindowCount, iMullCount, iWindowsetCount, oWrap, wrapProps, lWsInfos, lMullInfos, lWinInfos, lGaInfos, lGlassInfos, lSlabInfos, lWoodPanelInfos)
      GeneratePriceMods_PB8_S53(iWindowCount, iMullCount, iWindowsetCount, oWrap, wrapProps, lWsInfos, lMullInfos, lWinInfos, lGaInfos, lGlassInfos, lSlabInfos, lWoodPanelInfos)
      GeneratePriceMods_PB8_S54(iWindowCount, iMullCount, iWindowsetCount, oWrap, wrapProps, lWsInfos, lMullInfos, lWinInfos, lGaInfos, lGlassInfos, lSlabInfos, lWoodPanelInfos)
      GeneratePriceMods_PB8_S55(iWindowCount, iMullCount, iWindowsetCount, oWrap, wrapProps, lWsInfos, lMullInfos, lWinInfos, lGaInfos, lGlassInfos, lSlabInfos, lWoodPanelInfos)
      GeneratePriceMods_PB8_S56(iWindowCount, iMullCount, iWindowsetCount, oWrap, wrapProps, lWsInfos, lMullInfos, lWinInfos, lGaInfos, lGlassInfos, lSlabInfos, lWoodPanelInfos)
      GeneratePriceMods_PB8_S57(iWindowCount, iMullCount, iWindowsetCount, oWrap, wrapProps, lWsInfos, lMullInfos, lWinInfos, lGaInfos, lGlassInfos, lSlabInfos, lWoodPanelInfos)
      ' The method is Private, so it can be reached only from code inside GeneratedScript_Pricing,
      ' from any of its partial parts. Changing its signature affects callers in this class alone,
      ' but each stage call below must then be changed to match.
      GeneratePriceMods_PB8_S58(iWindowCount, iMullCount, iWindowsetCount, oWrap, wrapProps, lWsInfos, lMullInfos, lWinInfos, lGaInfos, lGlassInfos, lSlabInfos, lWoodPanelInfos)
      GeneratePriceMods_PB8_S59(iWindowCount, iMullCount, iWindowsetCount, oWrap, wrapProps, lWsInfos, lMullInfos, lWinInfos, lGaInfos, lGlassInfos, lSlabInfos, lWoodPanelInfos)
      GeneratePriceMods_PB8_S60(iWindowCount, iMullCount, iWindowsetCount, oWrap, wrapProps, lWsInfos, lMullInfos, lWinInfos, lGaInfos, lGlassInfos, lSlabInfos, lWoodPanelInfos)
      GeneratePriceMods_PB8_S61(iWindowCount, iMullCount, iWindowsetCount, oWrap, wrapProps, lWsInfos, lMullInfos, lWinInfos, lGaInfos, lGlassInfos, lSlabInfos, lWoodPanelInfos)
      GeneratePriceMods_PB8_S62(iWindowCount, iMullCount, iWindowsetCount, oWrap, wrapProps, lWsInfos, lMullInfos, lWinInfos, lGaInfos, lGlassInfos, lSlabInfos, lWoodPanelInfos)
      GeneratePriceMods_PB8_S63(iWindowCount, iMullCount, iWindowsetCount, oWrap, wrapProps, lWsInfos, lMullInfos, lWinInfos, lGaInfos, lGlassInfos, lSlabInfos, lWoodPanelInfos)
      GeneratePriceMods_PB8_S64(iWindowCount, iMullCount, iWindowsetCount, oWrap, wrapProps, lWsInfos, lMullInfos, lWinInfos, lGaInfos, lGlassInfos, lSlabInfos, lWoodPanelInfos)
      GeneratePriceMods_PB8_S65(iWindowCount, iMullCount, iWindowsetCount, oWrap, wrapProps, lWsInfos, lMullInfos, lWinInfos, lGaInfos, lGlassInfos, lSlabInfos, lWoodPanelInfos)
      GeneratePriceMods_PB8_S66(iWindowCount, iMullCount, iWindowsetCount, oWrap, wrapProps, lWsInfos, lMullInfos, lWinInfos, lGaInfos, lGlassInfos, lSlabInfos, lWoodPanelInfos)
      GeneratePriceMods_PB8_S67(iWindowCount, iMullCount, iWindowsetCount, oWrap, wrapProps, lWsInfos, lMullInfos, lWinInfos, lGaInfos, lGlassInfos, lSlabInfos, lWoodPanelInfos)
      ' A count of zero is passed on like any other value, and no stage is skipped when
      ' iWindowCount, iMullCount or iWindowsetCount is 0. A stage loop such as For i = 0 To
      ' iWindowCount - 1 runs zero times when the count is 0, so each stage must handle an empty
      ' set on its own terms.
      GeneratePriceMods_PB8_S68(iWindowCount, iMullCount, iWindowsetCount, oWrap, wrapProps, lWsInfos, lMullInfos, lWinInfos, lGaInfos, lGlassInfos, lSlabInfos, lWoodPanelInfos)
      GeneratePriceMods_PB8_S69(iWindowCount, iMullCount, iWindowsetCount, oWrap, wrapProps, lWsInfos, lMullInfos, lWinInfos, lGaInfos, lGlassInfos, lSlabInfos, lWoodPanelInfos)
      GeneratePriceMods_PB8_S70(iWindowCount, iMullCount, iWindowsetCount, oWrap, wrapProps, lWsInfos, lMullInfos, lWinInfos, lGaInfos, lGlassInfos, lSlabInfos, lWoodPanelInfos)
      GeneratePriceMods_PB8_S71(iWindowCount, iMullCount, iWindowsetCount, oWrap, wrapProps, lWsInfos, lMullInfos, lWinInfos, lGaInfos, lGlassInfos, lSlabInfos, lWoodPanelInfos)
      GeneratePriceMods_PB8_S72(iWindowCount, iMullCount, iWindowsetCount, oWrap, wrapProps, lWsInfos, lMullInfos, lWinInfos, lGaInfos, lGlassInfos, lSlabInfos, lWoodPanelInfos)
      GeneratePriceMods_PB8_S73(iWindowCount, iMullCount, iWindowsetCount, oWrap, wrapProps, lWsInfos, lMullInfos, lWinInfos, lGaInfos, lGlassInfos, lSlabInfos, lWoodPanelInfos)
      GeneratePriceMods_PB8_S74(iWindowCount, iMullCount, iWindowsetCount, oWrap, wrapProps, lWsInfos, lMullInfos, lWinInfos, lGaInfos, lGlassInfos, lSlabInfos, lWoodPanelInfos)
      GeneratePriceMods_PB8_S75(iWindowCount, iMullCount, iWindowsetCount, oWrap, wrapProps, lWsInfos, lMullInfos, lWinInfos, lGaInfos, lGlassInfos, lSlabInfos, lWoodPanelInfos)
      GeneratePriceMods_PB8_S76(iWindowCount, iMullCount, iWindowsetCount, oWrap, wrapProps, lWsInfos, lMullInfos, lWinInfos, lGaInfos, lGlassInfos, lSlabInfos, lWoodPanelInfos)
      GeneratePriceMods_PB8_S77(iWindowCount, iMullCount, iWindowsetCount, oWrap, wrapProps, lWsInfos, lMullInfos, lWinInfos, lGaInfos, lGlassInfos, lSlabInfos, lWoodPanelInfos)
      ' Counts are not compared with array lengths before being handed on. For example, with
      ' iWindowCount = 5 and a lWinInfos of length 3, every stage receives both unchanged. The
      ' first stage that indexes lWinInfos(3) throws IndexOutOfRangeException, which ends the
      ' chain at that stage.
      GeneratePriceMods_PB8_S78(iWindowCount, iMullCount, iWindowsetCount, oWrap, wrapProps, lWsInfos, lMullInfos, lWinInfos, lGaInfos, lGlassInfos, lSlabInfos, lWoodPanelInfos)
      GeneratePriceMods_PB8_S79(iWindowCount, iMullCount, iWindowsetCount, oWrap, wrapProps, lWsInfos, lMullInfos, lWinInfos, lGaInfos, lGlassInfos, lSlabInfos, lWoodPanelInfos)
      GeneratePriceMods_PB8_S80(iWindowCount, iMullCount, iWindowsetCount, oWrap, wrapProps, lWsInfos, lMullInfos, lWinInfos, lGaInfos, lGlassInfos, lSlabInfos, lWoodPanelInfos)
      GeneratePriceMods_PB8_S81(iWindowCount, iMullCount, iWindowsetCount, oWrap, wrapProps, lWsInfos, lMullInfos, lWinInfos, lGaInfos, lGlassInfos, lSlabInfos, lWoodPanelInfos)
      GeneratePriceMods_PB8_S82(iWindowCount, iMullCount, iWindowsetCount, oWrap, wrapProps, lWsInfos, lMullInfos, lWinInfos, lGaInfos, lGlassInfos, lSlabInfos, lWoodPanelInfos)
      GeneratePriceMods_PB8_S83(iWindowCount, iMullCount, iWindowsetCount, oWrap, wrapProps, lWsInfos, lMullInfos, lWinInfos, lGaInfos, lGlassInfos, lSlabInfos, lWoodPanelInfos)
      GeneratePriceMods_PB8_S84(iWindowCount, iMullCount, iWindowsetCount, oWrap, wrapProps, lWsInfos, lMullInfos, lWinInfos, lGaInfos, lGlassInfos, lSlabInfos, lWoodPanelInfos)
      GeneratePriceMods_PB8_S85(iWindowCount, iMullCount, iWindowsetCount, oWrap, wrapProps, lWsInfos, lMullInfos, lWinInfos, lGaInfos, lGlassInfos, lSlabInfos, lWoodPanelInfos)
      GeneratePriceMods_PB8_S86(iWindowCount, iMullCount, iWindowsetCount, oWrap, wrapProps, lWsInfos, lMullInfos, lWinInfos, lGaInfos, lGlassInfos, lSlabInfos, lWoodPanelInfos)
      GeneratePriceMods_PB8_S87(iWindowCount, iMullCount, iWindowsetCount, oWrap, wrapProps, lWsInfos, lMullInfos, lWinInfos, lGaInfos, lGlassInfos, lSlabInfos, lWoodPanelInfos)
      ' If WeltaRia.AVSAWrapping is a class, oWrap is one instance shared by every stage, and
      ' property changes made by a stage are seen by all later ones. A stage that assigns a new
      ' object to its own oWrap parameter does not change the instance the stages after it
      ' receive.
      GeneratePriceMods_PB8_S88(iWindowCount, iMullCount, iWindowsetCount, oWrap, wrapProps, lWsInfos, lMullInfos, lWinInfos, lGaInfos, lGlassInfos, lSlabInfos, lWoodPanelInfos)
      GeneratePriceMods_PB8_S89(iWindowCount, iMullCount, iWindowsetCount, oWrap, wrapProps, lWsInfos, lMullInfos, lWinInfos, lGaInfos, lGlassInfos, lSlabInfos, lWoodPanelInfos)
      GeneratePriceMods_PB8_S90(iWindowCount, iMullCount, iWindowsetCount, oWrap, wrapProps, lWsInfos, lMullInfos, lWinInfos, lGaInfos, lGlassInfos, lSlabInfos, lWoodPanelInfos)
      GeneratePriceMods_PB8_S91(iWindowCount, iMullCount, iWindowsetCount, oWrap, wrapProps, lWsInfos, lMullInfos, lWinInfos, lGaInfos, lGlassInfos, lSlabInfos, lWoodPanelInfos)
      GeneratePriceMods_PB8_S92(iWindowCount, iMullCount, iWindowsetCount, oWrap, wrapProps, lWsInfos, lMullInfos, lWinInfos, lGaInfos, lGlassInfos, lSlabInfos, lWoodPanelInfos)
      GeneratePriceMods_PB8_S93(iWindowCount, iMullCount, iWindowsetCount, oWrap, wrapProps, lWsInfos, lMullInfos, lWinInfos, lGaInfos, lGlassInfos, lSlabInfos, lWoodPanelInfos)
      GeneratePriceMods_PB8_S94(iWindowCount, iMullCount, iWindowsetCount, oWrap, wrapProps, lWsInfos, lMullInfos, lWinInfos, lGaInfos, lGlassInfos, lSlabInfos, lWoodPanelInfos)
      GeneratePriceMods_PB8_S95(iWindowCount, iMullCount, iWindowsetCount, oWrap, wrapProps, lWsInfos, lMullInfos, lWinInfos, lGaInfos, lGlassInfos, lSlabInfos, lWoodPanelInfos)
      GeneratePriceMods_PB8_S96(iWindowCount, iMullCount, iWindowsetCount, oWrap, wrapProps, lWsInfos, lMullInfos, lWinInfos, lGaInfos, lGlassInfos, lSlabInfos, lWoodPanelInfos)
      GeneratePriceMods_PB8_S97(iWindowCount, iMullCount, iWindowsetCount, oWrap, wrapProps, lWsInfos, lMullInfos, lWinInfos, lGaInfos, lGlassInfos, lSlabInfos, lWoodPanelInfos)
      ' A new stage goes at the point in this run where everything it reads is already written.
      ' For example, a stage that reads what S169 writes must be called after S169, and one whose
      ' output S170 reads must be called before S170.
      GeneratePriceMods_PB8_S98(iWindowCount, iMullCount, iWindowsetCount, oWrap, wrapProps, lWsInfos, lMullInfos, lWinInfos, lGaInfos, lGlassInfos, lSlabInfos, lWoodPanelInfos)
      GeneratePriceMods_PB8_S99(iWindowCount, iMullCount, iWindowsetCount, oWrap, wrapProps, lWsInfos, lMullInfos, lWinInfos, lGaInfos, lGlassInfos, lSlabInfos, lWoodPanelInfos)
      GeneratePriceMods_PB8_S100(iWindowCount, iMullCount, iWindowsetCount, oWrap, wrapProps, lWsInfos, lMullInfos, lWinInfos, lGaInfos, lGlassInfos, lSlabInfos, lWoodPanelInfos)
      GeneratePriceMods_PB8_S101(iWindowCount, iMullCount, iWindowsetCount, oWrap, wrapProps, lWsInfos, lMullInfos, lWinInfos, lGaInfos, lGlassInfos, lSlabInfos, lWoodPanelInfos)
      GeneratePriceMods_PB8_S102(iWindowCount, iMullCount, iWindowsetCount, oWrap, wrapProps, lWsInfos, lMullInfos, lWinInfos, lGaInfos, lGlassInfos, lSlabInfos, lWoodPanelInfos)
      GeneratePriceMods_PB8_S103(iWindowCount, iMullCount, iWindowsetCount, oWrap, wrapProps, lWsInfos, lMullInfos, lWinInfos, lGaInfos, lGlassInfos, lSlabInfos, lWoodPanelInfos)
      GeneratePriceMods_PB8_S104(iWindowCount, iMullCount, iWindowsetCount, oWrap, wrapProps, lWsInfos, lMullInfos, lWinInfos, lGaInfos, lGlassInfos, lSlabInfos, lWoodPanelInfos)
      GeneratePriceMods_PB8_S105(iWindowCount, iMullCount, iWindowsetCount, oWrap, wrapProps, lWsInfos, lMullInfos, lWinInfos, lGaInfos, lGlassInfos, lSlabInfos, lWoodPanelInfos)
      GeneratePriceMods_PB8_S106(iWindowCount, iMullCount, iWindowsetCount, oWrap, wrapProps, lWsInfos, lMullInfos, lWinInfos, lGaInfos, lGlassInfos, lSlabInfos, lWoodPanelInfos)
      GeneratePriceMods_PB8_S107(iWindowCount, iMullCount, iWindowsetCount, oWrap, wrapProps, lWsInfos, lMullInfos, lWinInfos, lGaInfos, lGlassInfos, lSlabInfos, lWoodPanelInfos)
      ' When a stage throws, the stage method named in the exception's stack trace shows where the
      ' chain stopped. Every stage called before it in this run has returned, and none after it
      ' has started.
      GeneratePriceMods_PB8_S108(iWindowCount, iMullCount, iWindowsetCount, oWrap, wrapProps, lWsInfos, lMullInfos, lWinInfos, lGaInfos, lGlassInfos, lSlabInfos, lWoodPanelInfos)
      GeneratePriceMods_PB8_S109(iWindowCount, iMullCount, iWindowsetCount, oWrap, wrapProps, lWsInfos, lMullInfos, lWinInfos, lGaInfos, lGlassInfos, lSlabInfos, lWoodPanelInfos)
      GeneratePriceMods_PB8_S110(iWindowCount, iMullCount, iWindowsetCount, oWrap, wrapProps, lWsInfos, lMullInfos, lWinInfos, lGaInfos, lGlassInfos, lSlabInfos, lWoodPanelInfos)
      GeneratePriceMods_PB8_S111(iWindowCount, iMullCount, iWindowsetCount, oWrap, wrapProps, lWsInfos, lMullInfos, lWinInfos, lGaInfos, lGlassInfos, lSlabInfos, lWoodPanelInfos)
      GeneratePriceMods_PB8_S112(iWindowCount, iMullCount, iWindowsetCount, oWrap, wrapProps, lWsInfos, lMullInfos, lWinInfos, lGaInfos, lGlassInfos, lSlabInfos, lWoodPanelInfos)
      GeneratePriceMods_PB8_S113(iWindowCount, iMullCount, iWindowsetCount, oWrap, wrapProps, lWsInfos, lMullInfos, lWinInfos, lGaInfos, lGlassInfos, lSlabInfos, lWoodPanelInfos)
      GeneratePriceMods_PB8_S114(iWindowCount, iMullCount, iWindowsetCount, oWrap, wrapProps, lWsInfos, lMullInfos, lWinInfos, lGaInfos, lGlassInfos, lSlabInfos, lWoodPanelInfos)
      GeneratePriceMods_PB8_S115(iWindowCount, iMullCount, iWindowsetCount, oWrap, wrapProps, lWsInfos, lMullInfos, lWinInfos, lGaInfos, lGlassInfos, lSlabInfos, lWoodPanelInfos)
      GeneratePriceMods_PB8_S116(iWindowCount, iMullCount, iWindowsetCount, oWrap, wrapProps, lWsInfos, lMullInfos, lWinInfos, lGaInfos, lGlassInfos, lSlabInfos, lWoodPanelInfos)
      GeneratePriceMods_PB8_S117(iWindowCount, iMullCount, iWindowsetCount, oWrap, wrapProps, lWsInfos, lMullInfos, lWinInfos, lGaInfos, lGlassInfos, lSlabInfos, lWoodPanelInfos)
      ' Calling this method a second time on the same arrays runs every stage again on data the
      ' first pass has already changed. A stage that overwrites a field gives the same result
      ' twice, while one that adds to a field accumulates. For example, adding 10 on each pass
      ' leaves 20 after two calls.
      GeneratePriceMods_PB8_S118(iWindowCount, iMullCount, iWindowsetCount, oWrap, wrapProps, lWsInfos, lMullInfos, lWinInfos, lGaInfos, lGlassInfos, lSlabInfos, lWoodPanelInfos)
      GeneratePriceMods_PB8_S119(iWindowCount, iMullCount, iWindowsetCount, oWrap, wrapProps, lWsInfos, lMullInfos, lWinInfos, lGaInfos, lGlassInfos, lSlabInfos, lWoodPanelInfos)
      GeneratePriceMods_PB8_S120(iWindowCount, iMullCount, iWindowsetCount, oWrap, wrapProps, lWsInfos, lMullInfos, lWinInfos, lGaInfos, lGlassInfos, lSlabInfos, lWoodPanelInfos)
      GeneratePriceMods_PB8_S121(iWindowCount, iMullCount, iWindowsetCount, oWrap, wrapProps, lWsInfos, lMullInfos, lWinInfos, lGaInfos, lGlassInfos, lSlabInfos, lWoodPanelInfos)
      GeneratePriceMods_PB8_S122(iWindowCount, iMullCount, iWindowsetCount, oWrap, wrapProps, lWsInfos, lMullInfos, lWinInfos, lGaInfos, lGlassInfos, lSlabInfos, lWoodPanelInfos)
      GeneratePriceMods_PB8_S123(iWindowCount, iMullCount, iWindowsetCount, oWrap, wrapProps, lWsInfos, lMullInfos, lWinInfos, lGaInfos, lGlassInfos, lSlabInfos, lWoodPanelInfos)
      GeneratePriceMods_PB8_S124(iWindowCount, iMullCount, iWindowsetCount, oWrap, wrapProps, lWsInfos, lMullInfos, lWinInfos, lGaInfos, lGlassInfos, lSlabInfos, lWoodPanelInfos)
      GeneratePriceMods_PB8_S125(iWindowCount, iMullCount, iWindowsetCount, oWrap, wrapProps, lWsInfos, lMullInfos, lWinInfos, lGaInfos, lGlassInfos, lSlabInfos, lWoodPanelInfos)
      GeneratePriceMods_PB8_S126(iWindowCount, iMullCount, iWindowsetCount, oWrap, wrapProps, lWsInfos, lMullInfos, lWinInfos, lGaInfos, lGlassInfos, lSlabInfos, lWoodPanelInfos)
      GeneratePriceMods_PB8_S127(iWindowCount, iMullCount, iWindowsetCount, oWrap, wrapProps, lWsInfos, lMullInfos, lWinInfos, lGaInfos, lGlassInfos, lSlabInfos, lWoodPanelInfos)
      GeneratePriceMods_PB8_S128(iWindowCount, iMullCount, iWindowsetCount, oWrap, wrapProps, lWsInfos, lMullInfos, lWinInfos, lGaInfos, lGlassInfos, lSlabInfos, lWoodPanelInfos)
      GeneratePriceMods_PB8_S129(iWindowCount, iMullCount, iWindowsetCount, oWrap, wrapProps, lWsInfos, lMullInfos, lWinInfos, lGaInfos, lGlassInfos, lSlabInfos, lWoodPanelInfos)
      GeneratePriceMods_PB8_S130(iWindowCount, iMullCount, iWindowsetCount, oWrap, wrapProps, lWsInfos, lMullInfos, lWinInfos, lGaInfos, lGlassInfos, lSlabInfos, lWoodPanelInfos)
      GeneratePriceMods_PB8_S131(iWindowCount, iMullCount, iWindowsetCount, oWrap, wrapProps, lWsInfos, lMullInfos, lWinInfos, lGaInfos, lGlassInfos, lSlabInfos, lWoodPanelInfos)
      GeneratePriceMods_PB8_S132(iWindowCount, iMullCount, iWindowsetCount, oWrap, wrapProps, lWsInfos, lMullInfos, lWinInfos, lGaInfos, lGlassInfos, lSlabInfos, lWoodPanelInfos)
      GeneratePriceMods_PB8_S133(iWindowCount, iMullCount, iWindowsetCount, oWrap, wrapProps, lWsInfos, lMullInfos, lWinInfos, lGaInfos, lGlassInfos, lSlabInfos, lWoodPanelInfos)
      GeneratePriceMods_PB8_S134(iWindowCount, iMullCount, iWindowsetCount, oWrap, wrapProps, lWsInfos, lMullInfos, lWinInfos, lGaInfos, lGlassInfos, lSlabInfos, lWoodPanelInfos)
      GeneratePriceMods_PB8_S135(iWindowCount, iMullCount, iWindowsetCount, oWrap, wrapProps, lWsInfos, lMullInfos, lWinInfos, lGaInfos, lGlassInfos, lSlabInfos, lWoodPanelInfos)
      GeneratePriceMods_PB8_S136(iWindowCount, iMullCount, iWindowsetCount, oWrap, wrapProps, lWsInfos, lMullInfos, lWinInfos, lGaInfos, lGlassInfos, lSlabInfos, lWoodPanelInfos)
      GeneratePriceMods_PB8_S137(iWindowCount, iMullCount, iWindowsetCount, oWrap, wrapProps, lWsInfos, lMullInfos, lWinInfos, lGaInfos, lGlassInfos, lSlabInfos, lWoodPanelInfos)
      ' Removing a stage call removes only that stage's writes. Later stages that read those
      ' fields then see whatever earlier stages or the caller left there, which can change results
      ' without any error.
      GeneratePriceMods_PB8_S138(iWindowCount, iMullCount, iWindowsetCount, oWrap, wrapProps, lWsInfos, lMullInfos, lWinInfos, lGaInfos, lGlassInfos, lSlabInfos, lWoodPanelInfos)
      GeneratePriceMods_PB8_S139(iWindowCount, iMullCount, iWindowsetCount, oWrap, wrapProps, lWsInfos, lMullInfos, lWinInfos, lGaInfos, lGlassInfos, lSlabInfos, lWoodPanelInfos)
      GeneratePriceMods_PB8_S140(iWindowCount, iMullCount, iWindowsetCount, oWrap, wrapProps, lWsInfos, lMullInfos, lWinInfos, lGaInfos, lGlassInfos, lSlabInfos, lWoodPanelInfos)
      GeneratePriceMods_PB8_S141(iWindowCount, iMullCount, iWindowsetCount, oWrap, wrapProps, lWsInfos, lMullInfos, lWinInfos, lGaInfos, lGlassInfos, lSlabInfos, lWoodPanelInfos)
      GeneratePriceMods_PB8_S142(iWindowCount, iMullCount, iWindowsetCount, oWrap, wrapProps, lWsInfos, lMullInfos, lWinInfos, lGaInfos, lGlassInfos, lSlabInfos, lWoodPanelInfos)
      GeneratePriceMods_PB8_S143(iWindowCount, iMullCount, iWindowsetCount, oWrap, wrapProps, lWsInfos, lMullInfos, lWinInfos, lGaInfos, lGlassInfos, lSlabInfos, lWoodPanelInfos)
      GeneratePriceMods_PB8_S144(iWindowCount, iMullCount, iWindowsetCount, oWrap, wrapProps, lWsInfos, lMullInfos, lWinInfos, lGaInfos, lGlassInfos, lSlabInfos, lWoodPanelInfos)
      GeneratePriceMods_PB8_S145(iWindowCount, iMullCount, iWindowsetCount, oWrap, wrapProps, lWsInfos, lMullInfos, lWinInfos, lGaInfos, lGlassInfos, lSlabInfos, lWoodPanelInfos)
      GeneratePriceMods_PB8_S146(iWindowCount, iMullCount, iWindowsetCount, oWrap, wrapProps, lWsInfos, lMullInfos, lWinInfos, lGaInfos, lGlassInfos, lSlabInfos, lWoodPanelInfos)
      GeneratePriceMods_PB8_S147(iWindowCount, iMullCount, iWindowsetCount, oWrap, wrapProps, lWsInfos, lMullInfos, lWinInfos, lGaInfos, lGlassInfos, lSlabInfos, lWoodPanelInfos)
      GeneratePriceMods_PB8_S148(iWindowCount, iMullCount, iWindowsetCount, oWrap, wrapProps, lWsInfos, lMullInfos, lWinInfos, lGaInfos, lGlassInfos, lSlabInfos, lWoodPanelInfos)
      GeneratePriceMods_PB8_S149(iWindowCount, iMullCount, iWindowsetCount, oWrap, wrapProps, lWsInfos, lMullInfos, lWinInfos, lGaInfos, lGlassInfos, lSlabInfos, lWoodPanelInfos)
      ' S150 is the last stage called. Whatever the arrays, oWrap and wrapProps hold after it
      ' returns is the state that remains once this method is done. A stage added after this call
      ' sees the output of all 150 stages, and a stage added before S1 sees the inputs exactly as
      ' the caller passed them.
      GeneratePriceMods_PB8_S150(iWindowCount, iMullCount, iWindowsetCount, oWrap, wrapProps, lWsInfos, lMullInfos, lWinInfos, lGaInfos, lGlassInfos, lSlabInfos, lWoodPanelInfos)
      End If
    End Sub

  End Class
