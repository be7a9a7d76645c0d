' What the generated pricing script's pieces call and no given file holds, written from its callers.
Partial Public Class GeneratedScript_Pricing

    Partial Private Class WrapInfo_PB8
        ''' <summary>The wrapping's answers book 8 reads, taken once (as WrapInfo_PB7 takes book 7's).</summary>
        <JitInPKCaching()>
        Public Sub New(ByVal oWrap As AVSAWrapping)
            ' The wrapping is stored before the two InitQuestions calls, so either of them that
            ' reads Me.oWrap sees this argument rather than Nothing.
            Me.oWrap = oWrap
            ' If InitQuestions1 throws, InitQuestions2 never runs and New throws, so no
            ' half-filled WrapInfo_PB8 reaches the caller.
            InitQuestions1()
            ' InitQuestions2 runs only after InitQuestions1 returns, so it can read any field the
            ' first pass set; swapping the two calls would lose that order.
            InitQuestions2()
        End Sub
    End Class

    ' Types the pieces declare and never set or read.
    Private Class WindquestTransomSegHeadBasePrices_PB1
    End Class
    ''' <summary>
    ''' Empty class, like the one above it: no fields and only the default constructor, so any
    ''' instance of it carries no data.
    ''' </summary>
    Private Class TransomSegHeadCoverPricing_PB2
    End Class
    ''' <summary>
    ''' The _PB suffixes of these eight empty classes run from _PB1 to _PB8, each used once.
    ''' </summary>
    Private Class TransomSegHeadJambCoverPricing_PB3
    End Class
    ''' <summary>
    ''' As a nested Private class, it can be named only from code inside GeneratedScript_Pricing.
    ''' </summary>
    Private Class CLTAccessoryPricing_PB4
    End Class
    ''' <summary>
    ''' Its one member is the parameterless constructor Visual Basic supplies, so New
    ''' TransomSegRectPricing_PB5() takes no arguments.
    ''' </summary>
    Private Class TransomSegRectPricing_PB5
    End Class
    ''' <summary>
    ''' Holds nothing; a variable of this type can only be compared with Nothing or another
    ''' instance, as it exposes no members beyond those of Object.
    ''' </summary>
    Private Class Model135SegHeadJambBasePrices_PB6
    End Class
    ''' <summary>
    ''' Empty and private; despite the shared _PB7 suffix it has no type relation to WrapInfo_PB7 or
    ''' MullInfo_PB7 used by the stages below.
    ''' </summary>
    Private Class TransomCornerBraceBasePrices_PB7
    End Class
    ''' <summary>
    ''' AttributeListXRefItem_PB8 shares the _PB8 suffix with WrapInfo_PB8 and MullInfo_PB8 but is
    ''' unrelated by type: it inherits only from Object.
    ''' </summary>
    Private Class AttributeListXRefItem_PB8
    End Class
    ''' <summary>
    ''' VZ holds no members of its own, only the nested class NewJoinNode; being Private, it keeps
    ''' NewJoinNode out of reach of code outside GeneratedScript_Pricing.
    ''' </summary>
    Private Class VZ
        ''' <summary>
        ''' Although declared Public, NewJoinNode is reachable only where VZ is, and is written as
        ''' VZ.NewJoinNode there.
        ''' </summary>
        Public Class NewJoinNode
        End Class
    End Class
    ''' <summary>
    ''' Same nesting shape as VZ: an empty outer class whose only member is a public nested class.
    ''' </summary>
    Private Class CST_PriceValues
        ''' <summary>
        ''' Referred to as CST_PriceValues.CST_PriceValuesRow; like its outer class it has no
        ''' fields, so a new row holds no values.
        ''' </summary>
        Public Class CST_PriceValuesRow
        End Class
    End Class

    ' The stages books 7 and 8 run in order (GeneratePriceMods_PB7_S156, GeneratePriceMods_PB8_S157 and
    ' GeneratePriceMods_PB8) and the rules their stages run for a window, a slab, a mull or the order, that
    ' no given file holds: none gives their rules, so each sets no price modifier.
    Private Sub GeneratePriceMods_PB7_S1(ByVal iWindowCount As Integer, ByVal iMullCount As Integer, ByVal iWindowsetCount As Integer, ByVal oWrap As AVSAWrapping, ByVal wrapProps As WrapInfo_PB7, ByVal lWsInfos() As WindowSetInfo_PB7, ByVal lMullInfos() As MullInfo_PB7, ByVal lWinInfos() As WindowInfo_PB7, ByVal lGaInfos() As GrilleAppInfo_PB7, ByVal lGlassInfos()() As GlassInfo_PB7, ByVal lSlabInfos()() As SlabInfo_PB7, ByVal lWoodPanelInfos()() As WoodPanelInfo_PB7)
    End Sub
    ''' <summary>
    ''' Book 7 stages share one signature of twelve ByVal parameters: the three counts first, then
    ''' the wrapping and its WrapInfo_PB7, then the per-object caches.
    ''' </summary>
    Private Sub GeneratePriceMods_PB7_S2(ByVal iWindowCount As Integer, ByVal iMullCount As Integer, ByVal iWindowsetCount As Integer, ByVal oWrap As AVSAWrapping, ByVal wrapProps As WrapInfo_PB7, ByVal lWsInfos() As WindowSetInfo_PB7, ByVal lMullInfos() As MullInfo_PB7, ByVal lWinInfos() As WindowInfo_PB7, ByVal lGaInfos() As GrilleAppInfo_PB7, ByVal lGlassInfos()() As GlassInfo_PB7, ByVal lSlabInfos()() As SlabInfo_PB7, ByVal lWoodPanelInfos()() As WoodPanelInfo_PB7)
    End Sub
    ''' <summary>
    ''' The three counts are Integer and go unchecked here, so a zero or negative count passes
    ''' through without error.
    ''' </summary>
    Private Sub GeneratePriceMods_PB7_S3(ByVal iWindowCount As Integer, ByVal iMullCount As Integer, ByVal iWindowsetCount As Integer, ByVal oWrap As AVSAWrapping, ByVal wrapProps As WrapInfo_PB7, ByVal lWsInfos() As WindowSetInfo_PB7, ByVal lMullInfos() As MullInfo_PB7, ByVal lWinInfos() As WindowInfo_PB7, ByVal lGaInfos() As GrilleAppInfo_PB7, ByVal lGlassInfos()() As GlassInfo_PB7, ByVal lSlabInfos()() As SlabInfo_PB7, ByVal lWoodPanelInfos()() As WoodPanelInfo_PB7)
    End Sub
    ''' <summary>
    ''' lGlassInfos, lSlabInfos and lWoodPanelInfos are jagged arrays: an array of arrays, each
    ''' inner one with its own length.
    ''' </summary>
    Private Sub GeneratePriceMods_PB7_S4(ByVal iWindowCount As Integer, ByVal iMullCount As Integer, ByVal iWindowsetCount As Integer, ByVal oWrap As AVSAWrapping, ByVal wrapProps As WrapInfo_PB7, ByVal lWsInfos() As WindowSetInfo_PB7, ByVal lMullInfos() As MullInfo_PB7, ByVal lWinInfos() As WindowInfo_PB7, ByVal lGaInfos() As GrilleAppInfo_PB7, ByVal lGlassInfos()() As GlassInfo_PB7, ByVal lSlabInfos()() As SlabInfo_PB7, ByVal lWoodPanelInfos()() As WoodPanelInfo_PB7)
    End Sub
    ''' <summary>
    ''' An empty body dereferences no argument, so passing Nothing for oWrap, wrapProps or any array
    ''' raises no exception.
    ''' </summary>
    Private Sub GeneratePriceMods_PB7_S5(ByVal iWindowCount As Integer, ByVal iMullCount As Integer, ByVal iWindowsetCount As Integer, ByVal oWrap As AVSAWrapping, ByVal wrapProps As WrapInfo_PB7, ByVal lWsInfos() As WindowSetInfo_PB7, ByVal lMullInfos() As MullInfo_PB7, ByVal lWinInfos() As WindowInfo_PB7, ByVal lGaInfos() As GrilleAppInfo_PB7, ByVal lGlassInfos()() As GlassInfo_PB7, ByVal lSlabInfos()() As SlabInfo_PB7, ByVal lWoodPanelInfos()() As WoodPanelInfo_PB7)
    End Sub
    ''' <summary>
    ''' Stage numbers skip values: after S5 the book 7 list goes to S7, then S10, with no S6, S8 or
    ''' S9 in this list.
    ''' </summary>
    Private Sub GeneratePriceMods_PB7_S7(ByVal iWindowCount As Integer, ByVal iMullCount As Integer, ByVal iWindowsetCount As Integer, ByVal oWrap As AVSAWrapping, ByVal wrapProps As WrapInfo_PB7, ByVal lWsInfos() As WindowSetInfo_PB7, ByVal lMullInfos() As MullInfo_PB7, ByVal lWinInfos() As WindowInfo_PB7, ByVal lGaInfos() As GrilleAppInfo_PB7, ByVal lGlassInfos()() As GlassInfo_PB7, ByVal lSlabInfos()() As SlabInfo_PB7, ByVal lWoodPanelInfos()() As WoodPanelInfo_PB7)
    End Sub
    ''' <summary>
    ''' ByVal on an array copies only the reference; a stage could change elements the caller sees,
    ''' though this one changes none.
    ''' </summary>
    Private Sub GeneratePriceMods_PB7_S10(ByVal iWindowCount As Integer, ByVal iMullCount As Integer, ByVal iWindowsetCount As Integer, ByVal oWrap As AVSAWrapping, ByVal wrapProps As WrapInfo_PB7, ByVal lWsInfos() As WindowSetInfo_PB7, ByVal lMullInfos() As MullInfo_PB7, ByVal lWinInfos() As WindowInfo_PB7, ByVal lGaInfos() As GrilleAppInfo_PB7, ByVal lGlassInfos()() As GlassInfo_PB7, ByVal lSlabInfos()() As SlabInfo_PB7, ByVal lWoodPanelInfos()() As WoodPanelInfo_PB7)
    End Sub
    ''' <summary>
    ''' Book 7 and book 8 both declare S18; the two differ only in their _PB7 and _PB8 parameter
    ''' types.
    ''' </summary>
    Private Sub GeneratePriceMods_PB7_S18(ByVal iWindowCount As Integer, ByVal iMullCount As Integer, ByVal iWindowsetCount As Integer, ByVal oWrap As AVSAWrapping, ByVal wrapProps As WrapInfo_PB7, ByVal lWsInfos() As WindowSetInfo_PB7, ByVal lMullInfos() As MullInfo_PB7, ByVal lWinInfos() As WindowInfo_PB7, ByVal lGaInfos() As GrilleAppInfo_PB7, ByVal lGlassInfos()() As GlassInfo_PB7, ByVal lSlabInfos()() As SlabInfo_PB7, ByVal lWoodPanelInfos()() As WoodPanelInfo_PB7)
    End Sub
    ''' <summary>
    ''' The shown MullInfo_PB8 does not inherit MullInfo_PB7, so book 8's mull caches cannot be
    ''' passed as lMullInfos to this book 7 stage.
    ''' </summary>
    Private Sub GeneratePriceMods_PB7_S20(ByVal iWindowCount As Integer, ByVal iMullCount As Integer, ByVal iWindowsetCount As Integer, ByVal oWrap As AVSAWrapping, ByVal wrapProps As WrapInfo_PB7, ByVal lWsInfos() As WindowSetInfo_PB7, ByVal lMullInfos() As MullInfo_PB7, ByVal lWinInfos() As WindowInfo_PB7, ByVal lGaInfos() As GrilleAppInfo_PB7, ByVal lGlassInfos()() As GlassInfo_PB7, ByVal lSlabInfos()() As SlabInfo_PB7, ByVal lWoodPanelInfos()() As WoodPanelInfo_PB7)
    End Sub
    ''' <summary>
    ''' Returns at once with no side effects, so calling it any number of times, in any order among
    ''' the stages, gives the same result.
    ''' </summary>
    Private Sub GeneratePriceMods_PB7_S33(ByVal iWindowCount As Integer, ByVal iMullCount As Integer, ByVal iWindowsetCount As Integer, ByVal oWrap As AVSAWrapping, ByVal wrapProps As WrapInfo_PB7, ByVal lWsInfos() As WindowSetInfo_PB7, ByVal lMullInfos() As MullInfo_PB7, ByVal lWinInfos() As WindowInfo_PB7, ByVal lGaInfos() As GrilleAppInfo_PB7, ByVal lGlassInfos()() As GlassInfo_PB7, ByVal lSlabInfos()() As SlabInfo_PB7, ByVal lWoodPanelInfos()() As WoodPanelInfo_PB7)
    End Sub
    ''' <summary>
    ''' iWindowCount, iMullCount and iWindowsetCount are passed beside the arrays, not taken from
    ''' their lengths, so nothing here checks that they agree.
    ''' </summary>
    Private Sub GeneratePriceMods_PB7_S35(ByVal iWindowCount As Integer, ByVal iMullCount As Integer, ByVal iWindowsetCount As Integer, ByVal oWrap As AVSAWrapping, ByVal wrapProps As WrapInfo_PB7, ByVal lWsInfos() As WindowSetInfo_PB7, ByVal lMullInfos() As MullInfo_PB7, ByVal lWinInfos() As WindowInfo_PB7, ByVal lGaInfos() As GrilleAppInfo_PB7, ByVal lGlassInfos()() As GlassInfo_PB7, ByVal lSlabInfos()() As SlabInfo_PB7, ByVal lWoodPanelInfos()() As WoodPanelInfo_PB7)
    End Sub
    ''' <summary>
    ''' S37 is the last stage number before the two lists part ways: book 7 next has S42, book 8
    ''' goes straight to S44.
    ''' </summary>
    Private Sub GeneratePriceMods_PB7_S37(ByVal iWindowCount As Integer, ByVal iMullCount As Integer, ByVal iWindowsetCount As Integer, ByVal oWrap As AVSAWrapping, ByVal wrapProps As WrapInfo_PB7, ByVal lWsInfos() As WindowSetInfo_PB7, ByVal lMullInfos() As MullInfo_PB7, ByVal lWinInfos() As WindowInfo_PB7, ByVal lGaInfos() As GrilleAppInfo_PB7, ByVal lGlassInfos()() As GlassInfo_PB7, ByVal lSlabInfos()() As SlabInfo_PB7, ByVal lWoodPanelInfos()() As WoodPanelInfo_PB7)
    End Sub
    ''' <summary>
    ''' Listed for book 7 only; the book 8 list here has no S42.
    ''' </summary>
    Private Sub GeneratePriceMods_PB7_S42(ByVal iWindowCount As Integer, ByVal iMullCount As Integer, ByVal iWindowsetCount As Integer, ByVal oWrap As AVSAWrapping, ByVal wrapProps As WrapInfo_PB7, ByVal lWsInfos() As WindowSetInfo_PB7, ByVal lMullInfos() As MullInfo_PB7, ByVal lWinInfos() As WindowInfo_PB7, ByVal lGaInfos() As GrilleAppInfo_PB7, ByVal lGlassInfos()() As GlassInfo_PB7, ByVal lSlabInfos()() As SlabInfo_PB7, ByVal lWoodPanelInfos()() As WoodPanelInfo_PB7)
    End Sub
    ''' <summary>
    ''' From S44 to S65 both lists hold the same stage numbers: 44, 45, 46, 50, 52, 58, 60, 63 and
    ''' 65.
    ''' </summary>
    Private Sub GeneratePriceMods_PB7_S44(ByVal iWindowCount As Integer, ByVal iMullCount As Integer, ByVal iWindowsetCount As Integer, ByVal oWrap As AVSAWrapping, ByVal wrapProps As WrapInfo_PB7, ByVal lWsInfos() As WindowSetInfo_PB7, ByVal lMullInfos() As MullInfo_PB7, ByVal lWinInfos() As WindowInfo_PB7, ByVal lGaInfos() As GrilleAppInfo_PB7, ByVal lGlassInfos()() As GlassInfo_PB7, ByVal lSlabInfos()() As SlabInfo_PB7, ByVal lWoodPanelInfos()() As WoodPanelInfo_PB7)
    End Sub
    ''' <summary>
    ''' Sub, not Function: a stage returns no value, so any effect it has must go through its
    ''' arguments or the class's own state.
    ''' </summary>
    Private Sub GeneratePriceMods_PB7_S45(ByVal iWindowCount As Integer, ByVal iMullCount As Integer, ByVal iWindowsetCount As Integer, ByVal oWrap As AVSAWrapping, ByVal wrapProps As WrapInfo_PB7, ByVal lWsInfos() As WindowSetInfo_PB7, ByVal lMullInfos() As MullInfo_PB7, ByVal lWinInfos() As WindowInfo_PB7, ByVal lGaInfos() As GrilleAppInfo_PB7, ByVal lGlassInfos()() As GlassInfo_PB7, ByVal lSlabInfos()() As SlabInfo_PB7, ByVal lWoodPanelInfos()() As WoodPanelInfo_PB7)
    End Sub
    ''' <summary>
    ''' Both oWrap and wrapProps are passed, so a stage can read the wrapping itself and also its
    ''' cached answers without rebuilding the cache.
    ''' </summary>
    Private Sub GeneratePriceMods_PB7_S46(ByVal iWindowCount As Integer, ByVal iMullCount As Integer, ByVal iWindowsetCount As Integer, ByVal oWrap As AVSAWrapping, ByVal wrapProps As WrapInfo_PB7, ByVal lWsInfos() As WindowSetInfo_PB7, ByVal lMullInfos() As MullInfo_PB7, ByVal lWinInfos() As WindowInfo_PB7, ByVal lGaInfos() As GrilleAppInfo_PB7, ByVal lGlassInfos()() As GlassInfo_PB7, ByVal lSlabInfos()() As SlabInfo_PB7, ByVal lWoodPanelInfos()() As WoodPanelInfo_PB7)
    End Sub
    ''' <summary>
    ''' Stage order is set by the caller, not here; the numeric suffix is part of the name only and
    ''' imposes no sequence at run time.
    ''' </summary>
    Private Sub GeneratePriceMods_PB7_S50(ByVal iWindowCount As Integer, ByVal iMullCount As Integer, ByVal iWindowsetCount As Integer, ByVal oWrap As AVSAWrapping, ByVal wrapProps As WrapInfo_PB7, ByVal lWsInfos() As WindowSetInfo_PB7, ByVal lMullInfos() As MullInfo_PB7, ByVal lWinInfos() As WindowInfo_PB7, ByVal lGaInfos() As GrilleAppInfo_PB7, ByVal lGlassInfos()() As GlassInfo_PB7, ByVal lSlabInfos()() As SlabInfo_PB7, ByVal lWoodPanelInfos()() As WoodPanelInfo_PB7)
    End Sub
    ''' <summary>
    ''' Nothing in the signature marks whether a stage handles windows, mulls or the whole order;
    ''' every book 7 stage takes all the caches at once.
    ''' </summary>
    Private Sub GeneratePriceMods_PB7_S52(ByVal iWindowCount As Integer, ByVal iMullCount As Integer, ByVal iWindowsetCount As Integer, ByVal oWrap As AVSAWrapping, ByVal wrapProps As WrapInfo_PB7, ByVal lWsInfos() As WindowSetInfo_PB7, ByVal lMullInfos() As MullInfo_PB7, ByVal lWinInfos() As WindowInfo_PB7, ByVal lGaInfos() As GrilleAppInfo_PB7, ByVal lGlassInfos()() As GlassInfo_PB7, ByVal lSlabInfos()() As SlabInfo_PB7, ByVal lWoodPanelInfos()() As WoodPanelInfo_PB7)
    End Sub
    ''' <summary>
    ''' lGaInfos is a flat array of GrilleAppInfo_PB7, unlike the glass, slab and wood panel caches,
    ''' which are nested one level deeper.
    ''' </summary>
    Private Sub GeneratePriceMods_PB7_S58(ByVal iWindowCount As Integer, ByVal iMullCount As Integer, ByVal iWindowsetCount As Integer, ByVal oWrap As AVSAWrapping, ByVal wrapProps As WrapInfo_PB7, ByVal lWsInfos() As WindowSetInfo_PB7, ByVal lMullInfos() As MullInfo_PB7, ByVal lWinInfos() As WindowInfo_PB7, ByVal lGaInfos() As GrilleAppInfo_PB7, ByVal lGlassInfos()() As GlassInfo_PB7, ByVal lSlabInfos()() As SlabInfo_PB7, ByVal lWoodPanelInfos()() As WoodPanelInfo_PB7)
    End Sub
    ''' <summary>
    ''' Rules for a stage go in a body like this one; changing the parameter list would also change
    ''' every place that calls it.
    ''' </summary>
    Private Sub GeneratePriceMods_PB7_S60(ByVal iWindowCount As Integer, ByVal iMullCount As Integer, ByVal iWindowsetCount As Integer, ByVal oWrap As AVSAWrapping, ByVal wrapProps As WrapInfo_PB7, ByVal lWsInfos() As WindowSetInfo_PB7, ByVal lMullInfos() As MullInfo_PB7, ByVal lWinInfos() As WindowInfo_PB7, ByVal lGaInfos() As GrilleAppInfo_PB7, ByVal lGlassInfos()() As GlassInfo_PB7, ByVal lSlabInfos()() As SlabInfo_PB7, ByVal lWoodPanelInfos()() As WoodPanelInfo_PB7)
    End Sub
    ''' <summary>
    ''' Private, so only code inside GeneratedScript_Pricing can call this stage.
    ''' </summary>
    Private Sub GeneratePriceMods_PB7_S63(ByVal iWindowCount As Integer, ByVal iMullCount As Integer, ByVal iWindowsetCount As Integer, ByVal oWrap As AVSAWrapping, ByVal wrapProps As WrapInfo_PB7, ByVal lWsInfos() As WindowSetInfo_PB7, ByVal lMullInfos() As MullInfo_PB7, ByVal lWinInfos() As WindowInfo_PB7, ByVal lGaInfos() As GrilleAppInfo_PB7, ByVal lGlassInfos()() As GlassInfo_PB7, ByVal lSlabInfos()() As SlabInfo_PB7, ByVal lWoodPanelInfos()() As WoodPanelInfo_PB7)
    End Sub
    ''' <summary>
    ''' S65 is the last of the run shared with book 8; after it book 7 lists S72 and S88 while book
    ''' 8 lists S67 and S73.
    ''' </summary>
    Private Sub GeneratePriceMods_PB7_S65(ByVal iWindowCount As Integer, ByVal iMullCount As Integer, ByVal iWindowsetCount As Integer, ByVal oWrap As AVSAWrapping, ByVal wrapProps As WrapInfo_PB7, ByVal lWsInfos() As WindowSetInfo_PB7, ByVal lMullInfos() As MullInfo_PB7, ByVal lWinInfos() As WindowInfo_PB7, ByVal lGaInfos() As GrilleAppInfo_PB7, ByVal lGlassInfos()() As GlassInfo_PB7, ByVal lSlabInfos()() As SlabInfo_PB7, ByVal lWoodPanelInfos()() As WoodPanelInfo_PB7)
    End Sub
    ''' <summary>
    ''' Book 7 only; the nearest book 8 stages are S67 and S73.
    ''' </summary>
    Private Sub GeneratePriceMods_PB7_S72(ByVal iWindowCount As Integer, ByVal iMullCount As Integer, ByVal iWindowsetCount As Integer, ByVal oWrap As AVSAWrapping, ByVal wrapProps As WrapInfo_PB7, ByVal lWsInfos() As WindowSetInfo_PB7, ByVal lMullInfos() As MullInfo_PB7, ByVal lWinInfos() As WindowInfo_PB7, ByVal lGaInfos() As GrilleAppInfo_PB7, ByVal lGlassInfos()() As GlassInfo_PB7, ByVal lSlabInfos()() As SlabInfo_PB7, ByVal lWoodPanelInfos()() As WoodPanelInfo_PB7)
    End Sub
    ''' <summary>
    ''' Book 7 lists S88 and S89, book 8 lists S89 and S90, so only S89 is common to both here.
    ''' </summary>
    Private Sub GeneratePriceMods_PB7_S88(ByVal iWindowCount As Integer, ByVal iMullCount As Integer, ByVal iWindowsetCount As Integer, ByVal oWrap As AVSAWrapping, ByVal wrapProps As WrapInfo_PB7, ByVal lWsInfos() As WindowSetInfo_PB7, ByVal lMullInfos() As MullInfo_PB7, ByVal lWinInfos() As WindowInfo_PB7, ByVal lGaInfos() As GrilleAppInfo_PB7, ByVal lGlassInfos()() As GlassInfo_PB7, ByVal lSlabInfos()() As SlabInfo_PB7, ByVal lWoodPanelInfos()() As WoodPanelInfo_PB7)
    End Sub
    ''' <summary>
    ''' Shares its number with GeneratePriceMods_PB8_S89, which has the same parameter list apart
    ''' from the _PB8 types.
    ''' </summary>
    Private Sub GeneratePriceMods_PB7_S89(ByVal iWindowCount As Integer, ByVal iMullCount As Integer, ByVal iWindowsetCount As Integer, ByVal oWrap As AVSAWrapping, ByVal wrapProps As WrapInfo_PB7, ByVal lWsInfos() As WindowSetInfo_PB7, ByVal lMullInfos() As MullInfo_PB7, ByVal lWinInfos() As WindowInfo_PB7, ByVal lGaInfos() As GrilleAppInfo_PB7, ByVal lGlassInfos()() As GlassInfo_PB7, ByVal lSlabInfos()() As SlabInfo_PB7, ByVal lWoodPanelInfos()() As WoodPanelInfo_PB7)
    End Sub
    ''' <summary>
    ''' Book 7 only, like S103, S109, S111 and S115 that follow; book 8 lists S101, S104, S110 and
    ''' S112 in this range instead.
    ''' </summary>
    Private Sub GeneratePriceMods_PB7_S100(ByVal iWindowCount As Integer, ByVal iMullCount As Integer, ByVal iWindowsetCount As Integer, ByVal oWrap As AVSAWrapping, ByVal wrapProps As WrapInfo_PB7, ByVal lWsInfos() As WindowSetInfo_PB7, ByVal lMullInfos() As MullInfo_PB7, ByVal lWinInfos() As WindowInfo_PB7, ByVal lGaInfos() As GrilleAppInfo_PB7, ByVal lGlassInfos()() As GlassInfo_PB7, ByVal lSlabInfos()() As SlabInfo_PB7, ByVal lWoodPanelInfos()() As WoodPanelInfo_PB7)
    End Sub
    ''' <summary>
    ''' The jagged arrays let a window's inner array be Nothing or empty; an empty body never
    ''' indexes them, so either is accepted.
    ''' </summary>
    Private Sub GeneratePriceMods_PB7_S103(ByVal iWindowCount As Integer, ByVal iMullCount As Integer, ByVal iWindowsetCount As Integer, ByVal oWrap As AVSAWrapping, ByVal wrapProps As WrapInfo_PB7, ByVal lWsInfos() As WindowSetInfo_PB7, ByVal lMullInfos() As MullInfo_PB7, ByVal lWinInfos() As WindowInfo_PB7, ByVal lGaInfos() As GrilleAppInfo_PB7, ByVal lGlassInfos()() As GlassInfo_PB7, ByVal lSlabInfos()() As SlabInfo_PB7, ByVal lWoodPanelInfos()() As WoodPanelInfo_PB7)
    End Sub
    ''' <summary>
    ''' No return value and no ByRef parameter, so the caller learns nothing from this call except
    ''' that it returned.
    ''' </summary>
    Private Sub GeneratePriceMods_PB7_S109(ByVal iWindowCount As Integer, ByVal iMullCount As Integer, ByVal iWindowsetCount As Integer, ByVal oWrap As AVSAWrapping, ByVal wrapProps As WrapInfo_PB7, ByVal lWsInfos() As WindowSetInfo_PB7, ByVal lMullInfos() As MullInfo_PB7, ByVal lWinInfos() As WindowInfo_PB7, ByVal lGaInfos() As GrilleAppInfo_PB7, ByVal lGlassInfos()() As GlassInfo_PB7, ByVal lSlabInfos()() As SlabInfo_PB7, ByVal lWoodPanelInfos()() As WoodPanelInfo_PB7)
    End Sub
    ''' <summary>
    ''' iWindowsetCount comes third, after the window and mull counts, in every stage of both books.
    ''' </summary>
    Private Sub GeneratePriceMods_PB7_S111(ByVal iWindowCount As Integer, ByVal iMullCount As Integer, ByVal iWindowsetCount As Integer, ByVal oWrap As AVSAWrapping, ByVal wrapProps As WrapInfo_PB7, ByVal lWsInfos() As WindowSetInfo_PB7, ByVal lMullInfos() As MullInfo_PB7, ByVal lWinInfos() As WindowInfo_PB7, ByVal lGaInfos() As GrilleAppInfo_PB7, ByVal lGlassInfos()() As GlassInfo_PB7, ByVal lSlabInfos()() As SlabInfo_PB7, ByVal lWoodPanelInfos()() As WoodPanelInfo_PB7)
    End Sub
    ''' <summary>
    ''' Last of the book 7 only stages between S100 and S116; from S116 to S118 the two lists match
    ''' again.
    ''' </summary>
    Private Sub GeneratePriceMods_PB7_S115(ByVal iWindowCount As Integer, ByVal iMullCount As Integer, ByVal iWindowsetCount As Integer, ByVal oWrap As AVSAWrapping, ByVal wrapProps As WrapInfo_PB7, ByVal lWsInfos() As WindowSetInfo_PB7, ByVal lMullInfos() As MullInfo_PB7, ByVal lWinInfos() As WindowInfo_PB7, ByVal lGaInfos() As GrilleAppInfo_PB7, ByVal lGlassInfos()() As GlassInfo_PB7, ByVal lSlabInfos()() As SlabInfo_PB7, ByVal lWoodPanelInfos()() As WoodPanelInfo_PB7)
    End Sub
    ''' <summary>
    ''' S116, S117 and S118 appear in both lists with matching numbers.
    ''' </summary>
    Private Sub GeneratePriceMods_PB7_S116(ByVal iWindowCount As Integer, ByVal iMullCount As Integer, ByVal iWindowsetCount As Integer, ByVal oWrap As AVSAWrapping, ByVal wrapProps As WrapInfo_PB7, ByVal lWsInfos() As WindowSetInfo_PB7, ByVal lMullInfos() As MullInfo_PB7, ByVal lWinInfos() As WindowInfo_PB7, ByVal lGaInfos() As GrilleAppInfo_PB7, ByVal lGlassInfos()() As GlassInfo_PB7, ByVal lSlabInfos()() As SlabInfo_PB7, ByVal lWoodPanelInfos()() As WoodPanelInfo_PB7)
    End Sub
    ''' <summary>
    ''' lWoodPanelInfos is the last parameter in every stage, with the glass and slab caches just
    ''' before it, in that order.
    ''' </summary>
    Private Sub GeneratePriceMods_PB7_S117(ByVal iWindowCount As Integer, ByVal iMullCount As Integer, ByVal iWindowsetCount As Integer, ByVal oWrap As AVSAWrapping, ByVal wrapProps As WrapInfo_PB7, ByVal lWsInfos() As WindowSetInfo_PB7, ByVal lMullInfos() As MullInfo_PB7, ByVal lWinInfos() As WindowInfo_PB7, ByVal lGaInfos() As GrilleAppInfo_PB7, ByVal lGlassInfos()() As GlassInfo_PB7, ByVal lSlabInfos()() As SlabInfo_PB7, ByVal lWoodPanelInfos()() As WoodPanelInfo_PB7)
    End Sub
    ''' <summary>
    ''' Book 8 follows S118 with S119, which book 7's list lacks; book 7 goes on to S136.
    ''' </summary>
    Private Sub GeneratePriceMods_PB7_S118(ByVal iWindowCount As Integer, ByVal iMullCount As Integer, ByVal iWindowsetCount As Integer, ByVal oWrap As AVSAWrapping, ByVal wrapProps As WrapInfo_PB7, ByVal lWsInfos() As WindowSetInfo_PB7, ByVal lMullInfos() As MullInfo_PB7, ByVal lWinInfos() As WindowInfo_PB7, ByVal lGaInfos() As GrilleAppInfo_PB7, ByVal lGlassInfos()() As GlassInfo_PB7, ByVal lSlabInfos()() As SlabInfo_PB7, ByVal lWoodPanelInfos()() As WoodPanelInfo_PB7)
    End Sub
    ''' <summary>
    ''' Book 7 only; book 8 has S137 in its place between S119 and S139.
    ''' </summary>
    Private Sub GeneratePriceMods_PB7_S136(ByVal iWindowCount As Integer, ByVal iMullCount As Integer, ByVal iWindowsetCount As Integer, ByVal oWrap As AVSAWrapping, ByVal wrapProps As WrapInfo_PB7, ByVal lWsInfos() As WindowSetInfo_PB7, ByVal lMullInfos() As MullInfo_PB7, ByVal lWinInfos() As WindowInfo_PB7, ByVal lGaInfos() As GrilleAppInfo_PB7, ByVal lGlassInfos()() As GlassInfo_PB7, ByVal lSlabInfos()() As SlabInfo_PB7, ByVal lWoodPanelInfos()() As WoodPanelInfo_PB7)
    End Sub
    ''' <summary>
    ''' Book 7 only; S139 after it is the next number both lists hold.
    ''' </summary>
    Private Sub GeneratePriceMods_PB7_S138(ByVal iWindowCount As Integer, ByVal iMullCount As Integer, ByVal iWindowsetCount As Integer, ByVal oWrap As AVSAWrapping, ByVal wrapProps As WrapInfo_PB7, ByVal lWsInfos() As WindowSetInfo_PB7, ByVal lMullInfos() As MullInfo_PB7, ByVal lWinInfos() As WindowInfo_PB7, ByVal lGaInfos() As GrilleAppInfo_PB7, ByVal lGlassInfos()() As GlassInfo_PB7, ByVal lSlabInfos()() As SlabInfo_PB7, ByVal lWoodPanelInfos()() As WoodPanelInfo_PB7)
    End Sub
    ''' <summary>
    ''' Common to both books; after it book 7 lists S143, S145 and S148, book 8 S140, S144 and S146.
    ''' </summary>
    Private Sub GeneratePriceMods_PB7_S139(ByVal iWindowCount As Integer, ByVal iMullCount As Integer, ByVal iWindowsetCount As Integer, ByVal oWrap As AVSAWrapping, ByVal wrapProps As WrapInfo_PB7, ByVal lWsInfos() As WindowSetInfo_PB7, ByVal lMullInfos() As MullInfo_PB7, ByVal lWinInfos() As WindowInfo_PB7, ByVal lGaInfos() As GrilleAppInfo_PB7, ByVal lGlassInfos()() As GlassInfo_PB7, ByVal lSlabInfos()() As SlabInfo_PB7, ByVal lWoodPanelInfos()() As WoodPanelInfo_PB7)
    End Sub
    ''' <summary>
    ''' Book 7 only, as are S145 and S148; book 8 uses S144 and S146.
    ''' </summary>
    Private Sub GeneratePriceMods_PB7_S143(ByVal iWindowCount As Integer, ByVal iMullCount As Integer, ByVal iWindowsetCount As Integer, ByVal oWrap As AVSAWrapping, ByVal wrapProps As WrapInfo_PB7, ByVal lWsInfos() As WindowSetInfo_PB7, ByVal lMullInfos() As MullInfo_PB7, ByVal lWinInfos() As WindowInfo_PB7, ByVal lGaInfos() As GrilleAppInfo_PB7, ByVal lGlassInfos()() As GlassInfo_PB7, ByVal lSlabInfos()() As SlabInfo_PB7, ByVal lWoodPanelInfos()() As WoodPanelInfo_PB7)
    End Sub
    ''' <summary>
    ''' The oWrap argument is an AVSAWrapping, the same type the WrapInfo_PB8 constructor takes.
    ''' </summary>
    Private Sub GeneratePriceMods_PB7_S145(ByVal iWindowCount As Integer, ByVal iMullCount As Integer, ByVal iWindowsetCount As Integer, ByVal oWrap As AVSAWrapping, ByVal wrapProps As WrapInfo_PB7, ByVal lWsInfos() As WindowSetInfo_PB7, ByVal lMullInfos() As MullInfo_PB7, ByVal lWinInfos() As WindowInfo_PB7, ByVal lGaInfos() As GrilleAppInfo_PB7, ByVal lGlassInfos()() As GlassInfo_PB7, ByVal lSlabInfos()() As SlabInfo_PB7, ByVal lWoodPanelInfos()() As WoodPanelInfo_PB7)
    End Sub
    ''' <summary>
    ''' Last book 7 only stage; S149 and S150 that follow are shared with book 8.
    ''' </summary>
    Private Sub GeneratePriceMods_PB7_S148(ByVal iWindowCount As Integer, ByVal iMullCount As Integer, ByVal iWindowsetCount As Integer, ByVal oWrap As AVSAWrapping, ByVal wrapProps As WrapInfo_PB7, ByVal lWsInfos() As WindowSetInfo_PB7, ByVal lMullInfos() As MullInfo_PB7, ByVal lWinInfos() As WindowInfo_PB7, ByVal lGaInfos() As GrilleAppInfo_PB7, ByVal lGlassInfos()() As GlassInfo_PB7, ByVal lSlabInfos()() As SlabInfo_PB7, ByVal lWoodPanelInfos()() As WoodPanelInfo_PB7)
    End Sub
    ''' <summary>
    ''' Shared with book 8; both lists contain S149 and S150.
    ''' </summary>
    Private Sub GeneratePriceMods_PB7_S149(ByVal iWindowCount As Integer, ByVal iMullCount As Integer, ByVal iWindowsetCount As Integer, ByVal oWrap As AVSAWrapping, ByVal wrapProps As WrapInfo_PB7, ByVal lWsInfos() As WindowSetInfo_PB7, ByVal lMullInfos() As MullInfo_PB7, ByVal lWinInfos() As WindowInfo_PB7, ByVal lGaInfos() As GrilleAppInfo_PB7, ByVal lGlassInfos()() As GlassInfo_PB7, ByVal lSlabInfos()() As SlabInfo_PB7, ByVal lWoodPanelInfos()() As WoodPanelInfo_PB7)
    End Sub
    ''' <summary>
    ''' Highest book 7 stage number in this list; book 8 goes on to S151 and S156.
    ''' </summary>
    Private Sub GeneratePriceMods_PB7_S150(ByVal iWindowCount As Integer, ByVal iMullCount As Integer, ByVal iWindowsetCount As Integer, ByVal oWrap As AVSAWrapping, ByVal wrapProps As WrapInfo_PB7, ByVal lWsInfos() As WindowSetInfo_PB7, ByVal lMullInfos() As MullInfo_PB7, ByVal lWinInfos() As WindowInfo_PB7, ByVal lGaInfos() As GrilleAppInfo_PB7, ByVal lGlassInfos()() As GlassInfo_PB7, ByVal lSlabInfos()() As SlabInfo_PB7, ByVal lWoodPanelInfos()() As WoodPanelInfo_PB7)
    End Sub
    ''' <summary>
    ''' Book 8's stages take the same twelve parameters as book 7's, in the same order, with every
    ''' cache type swapped for its _PB8 form.
    ''' </summary>
    Private Sub GeneratePriceMods_PB8_S1(ByVal iWindowCount As Integer, ByVal iMullCount As Integer, ByVal iWindowsetCount As Integer, ByVal oWrap As AVSAWrapping, ByVal wrapProps As WrapInfo_PB8, ByVal lWsInfos() As WindowSetInfo_PB8, ByVal lMullInfos() As MullInfo_PB8, ByVal lWinInfos() As WindowInfo_PB8, ByVal lGaInfos() As GrilleAppInfo_PB8, ByVal lGlassInfos()() As GlassInfo_PB8, ByVal lSlabInfos()() As SlabInfo_PB8, ByVal lWoodPanelInfos()() As WoodPanelInfo_PB8)
    End Sub
    ''' <summary>
    ''' wrapProps here is a WrapInfo_PB8, whose constructor stores the wrapping and runs
    ''' InitQuestions1 then InitQuestions2 before any stage can receive it.
    ''' </summary>
    Private Sub GeneratePriceMods_PB8_S2(ByVal iWindowCount As Integer, ByVal iMullCount As Integer, ByVal iWindowsetCount As Integer, ByVal oWrap As AVSAWrapping, ByVal wrapProps As WrapInfo_PB8, ByVal lWsInfos() As WindowSetInfo_PB8, ByVal lMullInfos() As MullInfo_PB8, ByVal lWinInfos() As WindowInfo_PB8, ByVal lGaInfos() As GrilleAppInfo_PB8, ByVal lGlassInfos()() As GlassInfo_PB8, ByVal lSlabInfos()() As SlabInfo_PB8, ByVal lWoodPanelInfos()() As WoodPanelInfo_PB8)
    End Sub
    ''' <summary>
    ''' lMullInfos holds MullInfo_PB8 objects; each starts with every CFNotSet_ field True and every
    ''' CF_ field False, the Boolean default.
    ''' </summary>
    Private Sub GeneratePriceMods_PB8_S3(ByVal iWindowCount As Integer, ByVal iMullCount As Integer, ByVal iWindowsetCount As Integer, ByVal oWrap As AVSAWrapping, ByVal wrapProps As WrapInfo_PB8, ByVal lWsInfos() As WindowSetInfo_PB8, ByVal lMullInfos() As MullInfo_PB8, ByVal lWinInfos() As WindowInfo_PB8, ByVal lGaInfos() As GrilleAppInfo_PB8, ByVal lGlassInfos()() As GlassInfo_PB8, ByVal lSlabInfos()() As SlabInfo_PB8, ByVal lWoodPanelInfos()() As WoodPanelInfo_PB8)
    End Sub
    ''' <summary>
    ''' A MullInfo_PB8 in lMullInfos has seven cached flags, from CF_CustomHeight to
    ''' CF_RunCollectionPricing; this stage reads none of them.
    ''' </summary>
    Private Sub GeneratePriceMods_PB8_S4(ByVal iWindowCount As Integer, ByVal iMullCount As Integer, ByVal iWindowsetCount As Integer, ByVal oWrap As AVSAWrapping, ByVal wrapProps As WrapInfo_PB8, ByVal lWsInfos() As WindowSetInfo_PB8, ByVal lMullInfos() As MullInfo_PB8, ByVal lWinInfos() As WindowInfo_PB8, ByVal lGaInfos() As GrilleAppInfo_PB8, ByVal lGlassInfos()() As GlassInfo_PB8, ByVal lSlabInfos()() As SlabInfo_PB8, ByVal lWoodPanelInfos()() As WoodPanelInfo_PB8)
    End Sub
    ''' <summary>
    ''' Since the stage leaves every CFNotSet_ flag untouched, a later reader of one still finds it
    ''' True and must work that flag out itself.
    ''' </summary>
    Private Sub GeneratePriceMods_PB8_S5(ByVal iWindowCount As Integer, ByVal iMullCount As Integer, ByVal iWindowsetCount As Integer, ByVal oWrap As AVSAWrapping, ByVal wrapProps As WrapInfo_PB8, ByVal lWsInfos() As WindowSetInfo_PB8, ByVal lMullInfos() As MullInfo_PB8, ByVal lWinInfos() As WindowInfo_PB8, ByVal lGaInfos() As GrilleAppInfo_PB8, ByVal lGlassInfos()() As GlassInfo_PB8, ByVal lSlabInfos()() As SlabInfo_PB8, ByVal lWoodPanelInfos()() As WoodPanelInfo_PB8)
    End Sub
    ''' <summary>
    ''' Same gaps as book 7 at the start: S5 is followed by S7 and then S10.
    ''' </summary>
    Private Sub GeneratePriceMods_PB8_S7(ByVal iWindowCount As Integer, ByVal iMullCount As Integer, ByVal iWindowsetCount As Integer, ByVal oWrap As AVSAWrapping, ByVal wrapProps As WrapInfo_PB8, ByVal lWsInfos() As WindowSetInfo_PB8, ByVal lMullInfos() As MullInfo_PB8, ByVal lWinInfos() As WindowInfo_PB8, ByVal lGaInfos() As GrilleAppInfo_PB8, ByVal lGlassInfos()() As GlassInfo_PB8, ByVal lSlabInfos()() As SlabInfo_PB8, ByVal lWoodPanelInfos()() As WoodPanelInfo_PB8)
    End Sub
    ''' <summary>
    ''' Passing Nothing for any of the twelve arguments raises nothing, since the body never touches
    ''' them.
    ''' </summary>
    Private Sub GeneratePriceMods_PB8_S10(ByVal iWindowCount As Integer, ByVal iMullCount As Integer, ByVal iWindowsetCount As Integer, ByVal oWrap As AVSAWrapping, ByVal wrapProps As WrapInfo_PB8, ByVal lWsInfos() As WindowSetInfo_PB8, ByVal lMullInfos() As MullInfo_PB8, ByVal lWinInfos() As WindowInfo_PB8, ByVal lGaInfos() As GrilleAppInfo_PB8, ByVal lGlassInfos()() As GlassInfo_PB8, ByVal lSlabInfos()() As SlabInfo_PB8, ByVal lWoodPanelInfos()() As WoodPanelInfo_PB8)
    End Sub
    ''' <summary>
    ''' The array arguments are ByVal, so the stage cannot point the caller's variables at new
    ''' arrays, only change their elements.
    ''' </summary>
    Private Sub GeneratePriceMods_PB8_S18(ByVal iWindowCount As Integer, ByVal iMullCount As Integer, ByVal iWindowsetCount As Integer, ByVal oWrap As AVSAWrapping, ByVal wrapProps As WrapInfo_PB8, ByVal lWsInfos() As WindowSetInfo_PB8, ByVal lMullInfos() As MullInfo_PB8, ByVal lWinInfos() As WindowInfo_PB8, ByVal lGaInfos() As GrilleAppInfo_PB8, ByVal lGlassInfos()() As GlassInfo_PB8, ByVal lSlabInfos()() As SlabInfo_PB8, ByVal lWoodPanelInfos()() As WoodPanelInfo_PB8)
    End Sub
    ''' <summary>
    ''' The counts are not tied to the array lengths, so a caller can pass an iWindowCount that
    ''' differs from lWinInfos.Length without any check.
    ''' </summary>
    Private Sub GeneratePriceMods_PB8_S20(ByVal iWindowCount As Integer, ByVal iMullCount As Integer, ByVal iWindowsetCount As Integer, ByVal oWrap As AVSAWrapping, ByVal wrapProps As WrapInfo_PB8, ByVal lWsInfos() As WindowSetInfo_PB8, ByVal lMullInfos() As MullInfo_PB8, ByVal lWinInfos() As WindowInfo_PB8, ByVal lGaInfos() As GrilleAppInfo_PB8, ByVal lGlassInfos()() As GlassInfo_PB8, ByVal lSlabInfos()() As SlabInfo_PB8, ByVal lWoodPanelInfos()() As WoodPanelInfo_PB8)
    End Sub
    ''' <summary>
    ''' Matches GeneratePriceMods_PB7_S33 in number; the two are separate methods and calling one
    ''' does not call the other.
    ''' </summary>
    Private Sub GeneratePriceMods_PB8_S33(ByVal iWindowCount As Integer, ByVal iMullCount As Integer, ByVal iWindowsetCount As Integer, ByVal oWrap As AVSAWrapping, ByVal wrapProps As WrapInfo_PB8, ByVal lWsInfos() As WindowSetInfo_PB8, ByVal lMullInfos() As MullInfo_PB8, ByVal lWinInfos() As WindowInfo_PB8, ByVal lGaInfos() As GrilleAppInfo_PB8, ByVal lGlassInfos()() As GlassInfo_PB8, ByVal lSlabInfos()() As SlabInfo_PB8, ByVal lWoodPanelInfos()() As WoodPanelInfo_PB8)
    End Sub
    ''' <summary>
    ''' Private Sub of GeneratedScript_Pricing; only members of that class can run it.
    ''' </summary>
    Private Sub GeneratePriceMods_PB8_S35(ByVal iWindowCount As Integer, ByVal iMullCount As Integer, ByVal iWindowsetCount As Integer, ByVal oWrap As AVSAWrapping, ByVal wrapProps As WrapInfo_PB8, ByVal lWsInfos() As WindowSetInfo_PB8, ByVal lMullInfos() As MullInfo_PB8, ByVal lWinInfos() As WindowInfo_PB8, ByVal lGaInfos() As GrilleAppInfo_PB8, ByVal lGlassInfos()() As GlassInfo_PB8, ByVal lSlabInfos()() As SlabInfo_PB8, ByVal lWoodPanelInfos()() As WoodPanelInfo_PB8)
    End Sub
    ''' <summary>
    ''' After S37 book 8's list skips to S44, with no S42.
    ''' </summary>
    Private Sub GeneratePriceMods_PB8_S37(ByVal iWindowCount As Integer, ByVal iMullCount As Integer, ByVal iWindowsetCount As Integer, ByVal oWrap As AVSAWrapping, ByVal wrapProps As WrapInfo_PB8, ByVal lWsInfos() As WindowSetInfo_PB8, ByVal lMullInfos() As MullInfo_PB8, ByVal lWinInfos() As WindowInfo_PB8, ByVal lGaInfos() As GrilleAppInfo_PB8, ByVal lGlassInfos()() As GlassInfo_PB8, ByVal lSlabInfos()() As SlabInfo_PB8, ByVal lWoodPanelInfos()() As WoodPanelInfo_PB8)
    End Sub
    ''' <summary>
    ''' Start of the run S44 to S65 that book 8 shares stage for stage with book 7.
    ''' </summary>
    Private Sub GeneratePriceMods_PB8_S44(ByVal iWindowCount As Integer, ByVal iMullCount As Integer, ByVal iWindowsetCount As Integer, ByVal oWrap As AVSAWrapping, ByVal wrapProps As WrapInfo_PB8, ByVal lWsInfos() As WindowSetInfo_PB8, ByVal lMullInfos() As MullInfo_PB8, ByVal lWinInfos() As WindowInfo_PB8, ByVal lGaInfos() As GrilleAppInfo_PB8, ByVal lGlassInfos()() As GlassInfo_PB8, ByVal lSlabInfos()() As SlabInfo_PB8, ByVal lWoodPanelInfos()() As WoodPanelInfo_PB8)
    End Sub
    ''' <summary>
    ''' As a Sub with no ByRef parameter, it can report a result only through the objects it is
    ''' handed or the class's fields.
    ''' </summary>
    Private Sub GeneratePriceMods_PB8_S45(ByVal iWindowCount As Integer, ByVal iMullCount As Integer, ByVal iWindowsetCount As Integer, ByVal oWrap As AVSAWrapping, ByVal wrapProps As WrapInfo_PB8, ByVal lWsInfos() As WindowSetInfo_PB8, ByVal lMullInfos() As MullInfo_PB8, ByVal lWinInfos() As WindowInfo_PB8, ByVal lGaInfos() As GrilleAppInfo_PB8, ByVal lGlassInfos()() As GlassInfo_PB8, ByVal lSlabInfos()() As SlabInfo_PB8, ByVal lWoodPanelInfos()() As WoodPanelInfo_PB8)
    End Sub
    ''' <summary>
    ''' oWrap and wrapProps arrive together; wrapProps was built from some AVSAWrapping, but nothing
    ''' here checks that it was this same oWrap.
    ''' </summary>
    Private Sub GeneratePriceMods_PB8_S46(ByVal iWindowCount As Integer, ByVal iMullCount As Integer, ByVal iWindowsetCount As Integer, ByVal oWrap As AVSAWrapping, ByVal wrapProps As WrapInfo_PB8, ByVal lWsInfos() As WindowSetInfo_PB8, ByVal lMullInfos() As MullInfo_PB8, ByVal lWinInfos() As WindowInfo_PB8, ByVal lGaInfos() As GrilleAppInfo_PB8, ByVal lGlassInfos()() As GlassInfo_PB8, ByVal lSlabInfos()() As SlabInfo_PB8, ByVal lWoodPanelInfos()() As WoodPanelInfo_PB8)
    End Sub
    ''' <summary>
    ''' Stages run in whatever order the caller calls them; the number in the name has no effect at
    ''' run time.
    ''' </summary>
    Private Sub GeneratePriceMods_PB8_S50(ByVal iWindowCount As Integer, ByVal iMullCount As Integer, ByVal iWindowsetCount As Integer, ByVal oWrap As AVSAWrapping, ByVal wrapProps As WrapInfo_PB8, ByVal lWsInfos() As WindowSetInfo_PB8, ByVal lMullInfos() As MullInfo_PB8, ByVal lWinInfos() As WindowInfo_PB8, ByVal lGaInfos() As GrilleAppInfo_PB8, ByVal lGlassInfos()() As GlassInfo_PB8, ByVal lSlabInfos()() As SlabInfo_PB8, ByVal lWoodPanelInfos()() As WoodPanelInfo_PB8)
    End Sub
    ''' <summary>
    ''' lGaInfos is one-dimensional, one GrilleAppInfo_PB8 per slot, while the glass, slab and wood
    ''' panel caches are arrays of arrays.
    ''' </summary>
    Private Sub GeneratePriceMods_PB8_S52(ByVal iWindowCount As Integer, ByVal iMullCount As Integer, ByVal iWindowsetCount As Integer, ByVal oWrap As AVSAWrapping, ByVal wrapProps As WrapInfo_PB8, ByVal lWsInfos() As WindowSetInfo_PB8, ByVal lMullInfos() As MullInfo_PB8, ByVal lWinInfos() As WindowInfo_PB8, ByVal lGaInfos() As GrilleAppInfo_PB8, ByVal lGlassInfos()() As GlassInfo_PB8, ByVal lSlabInfos()() As SlabInfo_PB8, ByVal lWoodPanelInfos()() As WoodPanelInfo_PB8)
    End Sub
    ''' <summary>
    ''' Calling it twice or not at all leaves every argument the same, since the body is empty.
    ''' </summary>
    Private Sub GeneratePriceMods_PB8_S58(ByVal iWindowCount As Integer, ByVal iMullCount As Integer, ByVal iWindowsetCount As Integer, ByVal oWrap As AVSAWrapping, ByVal wrapProps As WrapInfo_PB8, ByVal lWsInfos() As WindowSetInfo_PB8, ByVal lMullInfos() As MullInfo_PB8, ByVal lWinInfos() As WindowInfo_PB8, ByVal lGaInfos() As GrilleAppInfo_PB8, ByVal lGlassInfos()() As GlassInfo_PB8, ByVal lSlabInfos()() As SlabInfo_PB8, ByVal lWoodPanelInfos()() As WoodPanelInfo_PB8)
    End Sub
    ''' <summary>
    ''' Shared stage number with book 7's S60; the parameter lists differ only in book suffix.
    ''' </summary>
    Private Sub GeneratePriceMods_PB8_S60(ByVal iWindowCount As Integer, ByVal iMullCount As Integer, ByVal iWindowsetCount As Integer, ByVal oWrap As AVSAWrapping, ByVal wrapProps As WrapInfo_PB8, ByVal lWsInfos() As WindowSetInfo_PB8, ByVal lMullInfos() As MullInfo_PB8, ByVal lWinInfos() As WindowInfo_PB8, ByVal lGaInfos() As GrilleAppInfo_PB8, ByVal lGlassInfos()() As GlassInfo_PB8, ByVal lSlabInfos()() As SlabInfo_PB8, ByVal lWoodPanelInfos()() As WoodPanelInfo_PB8)
    End Sub
    ''' <summary>
    ''' Its book 7 counterpart is GeneratePriceMods_PB7_S63, with WrapInfo_PB7 and the other _PB7
    ''' caches in the same places.
    ''' </summary>
    Private Sub GeneratePriceMods_PB8_S63(ByVal iWindowCount As Integer, ByVal iMullCount As Integer, ByVal iWindowsetCount As Integer, ByVal oWrap As AVSAWrapping, ByVal wrapProps As WrapInfo_PB8, ByVal lWsInfos() As WindowSetInfo_PB8, ByVal lMullInfos() As MullInfo_PB8, ByVal lWinInfos() As WindowInfo_PB8, ByVal lGaInfos() As GrilleAppInfo_PB8, ByVal lGlassInfos()() As GlassInfo_PB8, ByVal lSlabInfos()() As SlabInfo_PB8, ByVal lWoodPanelInfos()() As WoodPanelInfo_PB8)
    End Sub
    ''' <summary>
    ''' Last number of the shared run; book 8 then lists S67 and S73, book 7 S72 and S88.
    ''' </summary>
    Private Sub GeneratePriceMods_PB8_S65(ByVal iWindowCount As Integer, ByVal iMullCount As Integer, ByVal iWindowsetCount As Integer, ByVal oWrap As AVSAWrapping, ByVal wrapProps As WrapInfo_PB8, ByVal lWsInfos() As WindowSetInfo_PB8, ByVal lMullInfos() As MullInfo_PB8, ByVal lWinInfos() As WindowInfo_PB8, ByVal lGaInfos() As GrilleAppInfo_PB8, ByVal lGlassInfos()() As GlassInfo_PB8, ByVal lSlabInfos()() As SlabInfo_PB8, ByVal lWoodPanelInfos()() As WoodPanelInfo_PB8)
    End Sub
    ''' <summary>
    ''' Book 8 only; no book 7 stage in this list is numbered S67.
    ''' </summary>
    Private Sub GeneratePriceMods_PB8_S67(ByVal iWindowCount As Integer, ByVal iMullCount As Integer, ByVal iWindowsetCount As Integer, ByVal oWrap As AVSAWrapping, ByVal wrapProps As WrapInfo_PB8, ByVal lWsInfos() As WindowSetInfo_PB8, ByVal lMullInfos() As MullInfo_PB8, ByVal lWinInfos() As WindowInfo_PB8, ByVal lGaInfos() As GrilleAppInfo_PB8, ByVal lGlassInfos()() As GlassInfo_PB8, ByVal lSlabInfos()() As SlabInfo_PB8, ByVal lWoodPanelInfos()() As WoodPanelInfo_PB8)
    End Sub
    ''' <summary>
    ''' Book 8 only, one past book 7's S72.
    ''' </summary>
    Private Sub GeneratePriceMods_PB8_S73(ByVal iWindowCount As Integer, ByVal iMullCount As Integer, ByVal iWindowsetCount As Integer, ByVal oWrap As AVSAWrapping, ByVal wrapProps As WrapInfo_PB8, ByVal lWsInfos() As WindowSetInfo_PB8, ByVal lMullInfos() As MullInfo_PB8, ByVal lWinInfos() As WindowInfo_PB8, ByVal lGaInfos() As GrilleAppInfo_PB8, ByVal lGlassInfos()() As GlassInfo_PB8, ByVal lSlabInfos()() As SlabInfo_PB8, ByVal lWoodPanelInfos()() As WoodPanelInfo_PB8)
    End Sub
    ''' <summary>
    ''' The one stage number between S67 and S101 that both lists hold.
    ''' </summary>
    Private Sub GeneratePriceMods_PB8_S89(ByVal iWindowCount As Integer, ByVal iMullCount As Integer, ByVal iWindowsetCount As Integer, ByVal oWrap As AVSAWrapping, ByVal wrapProps As WrapInfo_PB8, ByVal lWsInfos() As WindowSetInfo_PB8, ByVal lMullInfos() As MullInfo_PB8, ByVal lWinInfos() As WindowInfo_PB8, ByVal lGaInfos() As GrilleAppInfo_PB8, ByVal lGlassInfos()() As GlassInfo_PB8, ByVal lSlabInfos()() As SlabInfo_PB8, ByVal lWoodPanelInfos()() As WoodPanelInfo_PB8)
    End Sub
    ''' <summary>
    ''' Book 8 only; book 7 has S88 where book 8 has S90.
    ''' </summary>
    Private Sub GeneratePriceMods_PB8_S90(ByVal iWindowCount As Integer, ByVal iMullCount As Integer, ByVal iWindowsetCount As Integer, ByVal oWrap As AVSAWrapping, ByVal wrapProps As WrapInfo_PB8, ByVal lWsInfos() As WindowSetInfo_PB8, ByVal lMullInfos() As MullInfo_PB8, ByVal lWinInfos() As WindowInfo_PB8, ByVal lGaInfos() As GrilleAppInfo_PB8, ByVal lGlassInfos()() As GlassInfo_PB8, ByVal lSlabInfos()() As SlabInfo_PB8, ByVal lWoodPanelInfos()() As WoodPanelInfo_PB8)
    End Sub
    ''' <summary>
    ''' Book 8 only, as are S104, S110 and S112; book 7 has S100, S103, S109, S111 and S115 in that
    ''' stretch.
    ''' </summary>
    Private Sub GeneratePriceMods_PB8_S101(ByVal iWindowCount As Integer, ByVal iMullCount As Integer, ByVal iWindowsetCount As Integer, ByVal oWrap As AVSAWrapping, ByVal wrapProps As WrapInfo_PB8, ByVal lWsInfos() As WindowSetInfo_PB8, ByVal lMullInfos() As MullInfo_PB8, ByVal lWinInfos() As WindowInfo_PB8, ByVal lGaInfos() As GrilleAppInfo_PB8, ByVal lGlassInfos()() As GlassInfo_PB8, ByVal lSlabInfos()() As SlabInfo_PB8, ByVal lWoodPanelInfos()() As WoodPanelInfo_PB8)
    End Sub
    ''' <summary>
    ''' An array argument of length zero is accepted; the body has no loop that would index it.
    ''' </summary>
    Private Sub GeneratePriceMods_PB8_S104(ByVal iWindowCount As Integer, ByVal iMullCount As Integer, ByVal iWindowsetCount As Integer, ByVal oWrap As AVSAWrapping, ByVal wrapProps As WrapInfo_PB8, ByVal lWsInfos() As WindowSetInfo_PB8, ByVal lMullInfos() As MullInfo_PB8, ByVal lWinInfos() As WindowInfo_PB8, ByVal lGaInfos() As GrilleAppInfo_PB8, ByVal lGlassInfos()() As GlassInfo_PB8, ByVal lSlabInfos()() As SlabInfo_PB8, ByVal lWoodPanelInfos()() As WoodPanelInfo_PB8)
    End Sub
    ''' <summary>
    ''' Whatever the WrapInfo_PB8 constructor set in wrapProps, it set at New, before this stage is
    ''' called.
    ''' </summary>
    Private Sub GeneratePriceMods_PB8_S110(ByVal iWindowCount As Integer, ByVal iMullCount As Integer, ByVal iWindowsetCount As Integer, ByVal oWrap As AVSAWrapping, ByVal wrapProps As WrapInfo_PB8, ByVal lWsInfos() As WindowSetInfo_PB8, ByVal lMullInfos() As MullInfo_PB8, ByVal lWinInfos() As WindowInfo_PB8, ByVal lGaInfos() As GrilleAppInfo_PB8, ByVal lGlassInfos()() As GlassInfo_PB8, ByVal lSlabInfos()() As SlabInfo_PB8, ByVal lWoodPanelInfos()() As WoodPanelInfo_PB8)
    End Sub
    ''' <summary>
    ''' Book 8 only; the next stage, S116, is shared with book 7 again.
    ''' </summary>
    Private Sub GeneratePriceMods_PB8_S112(ByVal iWindowCount As Integer, ByVal iMullCount As Integer, ByVal iWindowsetCount As Integer, ByVal oWrap As AVSAWrapping, ByVal wrapProps As WrapInfo_PB8, ByVal lWsInfos() As WindowSetInfo_PB8, ByVal lMullInfos() As MullInfo_PB8, ByVal lWinInfos() As WindowInfo_PB8, ByVal lGaInfos() As GrilleAppInfo_PB8, ByVal lGlassInfos()() As GlassInfo_PB8, ByVal lSlabInfos()() As SlabInfo_PB8, ByVal lWoodPanelInfos()() As WoodPanelInfo_PB8)
    End Sub
    ''' <summary>
    ''' S116 to S118 match book 7's numbers; S119 after them is book 8 only.
    ''' </summary>
    Private Sub GeneratePriceMods_PB8_S116(ByVal iWindowCount As Integer, ByVal iMullCount As Integer, ByVal iWindowsetCount As Integer, ByVal oWrap As AVSAWrapping, ByVal wrapProps As WrapInfo_PB8, ByVal lWsInfos() As WindowSetInfo_PB8, ByVal lMullInfos() As MullInfo_PB8, ByVal lWinInfos() As WindowInfo_PB8, ByVal lGaInfos() As GrilleAppInfo_PB8, ByVal lGlassInfos()() As GlassInfo_PB8, ByVal lSlabInfos()() As SlabInfo_PB8, ByVal lWoodPanelInfos()() As WoodPanelInfo_PB8)
    End Sub
    ''' <summary>
    ''' Twelve parameters, all ByVal, the same as every other stage in this class.
    ''' </summary>
    Private Sub GeneratePriceMods_PB8_S117(ByVal iWindowCount As Integer, ByVal iMullCount As Integer, ByVal iWindowsetCount As Integer, ByVal oWrap As AVSAWrapping, ByVal wrapProps As WrapInfo_PB8, ByVal lWsInfos() As WindowSetInfo_PB8, ByVal lMullInfos() As MullInfo_PB8, ByVal lWinInfos() As WindowInfo_PB8, ByVal lGaInfos() As GrilleAppInfo_PB8, ByVal lGlassInfos()() As GlassInfo_PB8, ByVal lSlabInfos()() As SlabInfo_PB8, ByVal lWoodPanelInfos()() As WoodPanelInfo_PB8)
    End Sub
    ''' <summary>
    ''' Last of the trio book 8 shares with book 7 before S119.
    ''' </summary>
    Private Sub GeneratePriceMods_PB8_S118(ByVal iWindowCount As Integer, ByVal iMullCount As Integer, ByVal iWindowsetCount As Integer, ByVal oWrap As AVSAWrapping, ByVal wrapProps As WrapInfo_PB8, ByVal lWsInfos() As WindowSetInfo_PB8, ByVal lMullInfos() As MullInfo_PB8, ByVal lWinInfos() As WindowInfo_PB8, ByVal lGaInfos() As GrilleAppInfo_PB8, ByVal lGlassInfos()() As GlassInfo_PB8, ByVal lSlabInfos()() As SlabInfo_PB8, ByVal lWoodPanelInfos()() As WoodPanelInfo_PB8)
    End Sub
    ''' <summary>
    ''' Book 8 only; book 7's list has no S119.
    ''' </summary>
    Private Sub GeneratePriceMods_PB8_S119(ByVal iWindowCount As Integer, ByVal iMullCount As Integer, ByVal iWindowsetCount As Integer, ByVal oWrap As AVSAWrapping, ByVal wrapProps As WrapInfo_PB8, ByVal lWsInfos() As WindowSetInfo_PB8, ByVal lMullInfos() As MullInfo_PB8, ByVal lWinInfos() As WindowInfo_PB8, ByVal lGaInfos() As GrilleAppInfo_PB8, ByVal lGlassInfos()() As GlassInfo_PB8, ByVal lSlabInfos()() As SlabInfo_PB8, ByVal lWoodPanelInfos()() As WoodPanelInfo_PB8)
    End Sub
    ''' <summary>
    ''' Book 8 only; book 7 has S136 and S138 around this number.
    ''' </summary>
    Private Sub GeneratePriceMods_PB8_S137(ByVal iWindowCount As Integer, ByVal iMullCount As Integer, ByVal iWindowsetCount As Integer, ByVal oWrap As AVSAWrapping, ByVal wrapProps As WrapInfo_PB8, ByVal lWsInfos() As WindowSetInfo_PB8, ByVal lMullInfos() As MullInfo_PB8, ByVal lWinInfos() As WindowInfo_PB8, ByVal lGaInfos() As GrilleAppInfo_PB8, ByVal lGlassInfos()() As GlassInfo_PB8, ByVal lSlabInfos()() As SlabInfo_PB8, ByVal lWoodPanelInfos()() As WoodPanelInfo_PB8)
    End Sub
    ''' <summary>
    ''' Shared with book 7's S139; next, book 8 lists S140, S144 and S146 where book 7 has S143,
    ''' S145 and S148.
    ''' </summary>
    Private Sub GeneratePriceMods_PB8_S139(ByVal iWindowCount As Integer, ByVal iMullCount As Integer, ByVal iWindowsetCount As Integer, ByVal oWrap As AVSAWrapping, ByVal wrapProps As WrapInfo_PB8, ByVal lWsInfos() As WindowSetInfo_PB8, ByVal lMullInfos() As MullInfo_PB8, ByVal lWinInfos() As WindowInfo_PB8, ByVal lGaInfos() As GrilleAppInfo_PB8, ByVal lGlassInfos()() As GlassInfo_PB8, ByVal lSlabInfos()() As SlabInfo_PB8, ByVal lWoodPanelInfos()() As WoodPanelInfo_PB8)
    End Sub
    ''' <summary>
    ''' Book 8 only, one past the shared S139.
    ''' </summary>
    Private Sub GeneratePriceMods_PB8_S140(ByVal iWindowCount As Integer, ByVal iMullCount As Integer, ByVal iWindowsetCount As Integer, ByVal oWrap As AVSAWrapping, ByVal wrapProps As WrapInfo_PB8, ByVal lWsInfos() As WindowSetInfo_PB8, ByVal lMullInfos() As MullInfo_PB8, ByVal lWinInfos() As WindowInfo_PB8, ByVal lGaInfos() As GrilleAppInfo_PB8, ByVal lGlassInfos()() As GlassInfo_PB8, ByVal lSlabInfos()() As SlabInfo_PB8, ByVal lWoodPanelInfos()() As WoodPanelInfo_PB8)
    End Sub
    ''' <summary>
    ''' Book 8 only; book 7 has S143 and S145 around it.
    ''' </summary>
    Private Sub GeneratePriceMods_PB8_S144(ByVal iWindowCount As Integer, ByVal iMullCount As Integer, ByVal iWindowsetCount As Integer, ByVal oWrap As AVSAWrapping, ByVal wrapProps As WrapInfo_PB8, ByVal lWsInfos() As WindowSetInfo_PB8, ByVal lMullInfos() As MullInfo_PB8, ByVal lWinInfos() As WindowInfo_PB8, ByVal lGaInfos() As GrilleAppInfo_PB8, ByVal lGlassInfos()() As GlassInfo_PB8, ByVal lSlabInfos()() As SlabInfo_PB8, ByVal lWoodPanelInfos()() As WoodPanelInfo_PB8)
    End Sub
    ''' <summary>
    ''' Book 8 only; the next stages, S149 and S150, are shared with book 7.
    ''' </summary>
    Private Sub GeneratePriceMods_PB8_S146(ByVal iWindowCount As Integer, ByVal iMullCount As Integer, ByVal iWindowsetCount As Integer, ByVal oWrap As AVSAWrapping, ByVal wrapProps As WrapInfo_PB8, ByVal lWsInfos() As WindowSetInfo_PB8, ByVal lMullInfos() As MullInfo_PB8, ByVal lWinInfos() As WindowInfo_PB8, ByVal lGaInfos() As GrilleAppInfo_PB8, ByVal lGlassInfos()() As GlassInfo_PB8, ByVal lSlabInfos()() As SlabInfo_PB8, ByVal lWoodPanelInfos()() As WoodPanelInfo_PB8)
    End Sub
    ''' <summary>
    ''' Shared with book 7; iMullCount sits second among the counts here, as in every stage.
    ''' </summary>
    Private Sub GeneratePriceMods_PB8_S149(ByVal iWindowCount As Integer, ByVal iMullCount As Integer, ByVal iWindowsetCount As Integer, ByVal oWrap As AVSAWrapping, ByVal wrapProps As WrapInfo_PB8, ByVal lWsInfos() As WindowSetInfo_PB8, ByVal lMullInfos() As MullInfo_PB8, ByVal lWinInfos() As WindowInfo_PB8, ByVal lGaInfos() As GrilleAppInfo_PB8, ByVal lGlassInfos()() As GlassInfo_PB8, ByVal lSlabInfos()() As SlabInfo_PB8, ByVal lWoodPanelInfos()() As WoodPanelInfo_PB8)
    End Sub
    ''' <summary>
    ''' Book 7's highest stage number is S150; book 8's list goes further.
    ''' </summary>
    Private Sub GeneratePriceMods_PB8_S150(ByVal iWindowCount As Integer, ByVal iMullCount As Integer, ByVal iWindowsetCount As Integer, ByVal oWrap As AVSAWrapping, ByVal wrapProps As WrapInfo_PB8, ByVal lWsInfos() As WindowSetInfo_PB8, ByVal lMullInfos() As MullInfo_PB8, ByVal lWinInfos() As WindowInfo_PB8, ByVal lGaInfos() As GrilleAppInfo_PB8, ByVal lGlassInfos()() As GlassInfo_PB8, ByVal lSlabInfos()() As SlabInfo_PB8, ByVal lWoodPanelInfos()() As WoodPanelInfo_PB8)
    End Sub
    ''' <summary>
    ''' Book 8 only, like S156 below; book 7's list has neither.
    ''' </summary>
    Private Sub GeneratePriceMods_PB8_S151(ByVal iWindowCount As Integer, ByVal iMullCount As Integer, ByVal iWindowsetCount As Integer, ByVal oWrap As AVSAWrapping, ByVal wrapProps As WrapInfo_PB8, ByVal lWsInfos() As WindowSetInfo_PB8, ByVal lMullInfos() As MullInfo_PB8, ByVal lWinInfos() As WindowInfo_PB8, ByVal lGaInfos() As GrilleAppInfo_PB8, ByVal lGlassInfos()() As GlassInfo_PB8, ByVal lSlabInfos()() As SlabInfo_PB8, ByVal lWoodPanelInfos()() As WoodPanelInfo_PB8)
    End Sub
    ''' <summary>
    ''' Highest stage number listed for either book.
    ''' </summary>
    Private Sub GeneratePriceMods_PB8_S156(ByVal iWindowCount As Integer, ByVal iMullCount As Integer, ByVal iWindowsetCount As Integer, ByVal oWrap As AVSAWrapping, ByVal wrapProps As WrapInfo_PB8, ByVal lWsInfos() As WindowSetInfo_PB8, ByVal lMullInfos() As MullInfo_PB8, ByVal lWinInfos() As WindowInfo_PB8, ByVal lGaInfos() As GrilleAppInfo_PB8, ByVal lGlassInfos()() As GlassInfo_PB8, ByVal lSlabInfos()() As SlabInfo_PB8, ByVal lWoodPanelInfos()() As WoodPanelInfo_PB8)
    End Sub
    ''' <summary>
    ''' Rule methods take one object at a time, not the arrays: the wrapping, its WrapInfo_PB7, one
    ''' window set, one window and one grille cache, then a unit PriceModContainer with the window's
    ''' index.
    ''' </summary>
    Private Sub GeneratePriceMods_PB7_R84826(ByVal oWrap As AVSAWrapping, ByVal wrapProps As WrapInfo_PB7, ByVal oWs As WindowSetInfo_PB7, ByVal oWin As WindowInfo_PB7, ByVal oGa As GrilleAppInfo_PB7, ByVal oUnitPm As PriceModContainer, ByVal iWindow As Integer)
    End Sub
    ''' <summary>
    ''' Slab-level shape: the unit container and window index, plus a second PriceModContainer for
    ''' the slab, the SlabInfo_PB7 and its index iSlab.
    ''' </summary>
    Private Sub GeneratePriceMods_PB7_R84827(ByVal oWrap As AVSAWrapping, ByVal wrapProps As WrapInfo_PB7, ByVal oWs As WindowSetInfo_PB7, ByVal oWin As WindowInfo_PB7, ByVal oGa As GrilleAppInfo_PB7, ByVal oUnitPm As PriceModContainer, ByVal iWindow As Integer, ByVal oSlabPm As PriceModContainer, ByVal oSlab As SlabInfo_PB7, ByVal iSlab As Integer)
    End Sub
    ''' <summary>
    ''' Takes no PriceModContainer and no index, only the five shared arguments, so none of its
    ''' parameters is a place to record a price modifier.
    ''' </summary>
    Private Sub GeneratePriceMods_PB7_R84828(ByVal oWrap As AVSAWrapping, ByVal wrapProps As WrapInfo_PB7, ByVal oWs As WindowSetInfo_PB7, ByVal oWin As WindowInfo_PB7, ByVal oGa As GrilleAppInfo_PB7)
    End Sub
    ''' <summary>
    ''' Same parameter list as R84826: a window-level rule with the unit container and iWindow.
    ''' </summary>
    Private Sub GeneratePriceMods_PB7_R84829(ByVal oWrap As AVSAWrapping, ByVal wrapProps As WrapInfo_PB7, ByVal oWs As WindowSetInfo_PB7, ByVal oWin As WindowInfo_PB7, ByVal oGa As GrilleAppInfo_PB7, ByVal oUnitPm As PriceModContainer, ByVal iWindow As Integer)
    End Sub
    ''' <summary>
    ''' Same slab-level parameter list as R84827.
    ''' </summary>
    Private Sub GeneratePriceMods_PB7_R84830(ByVal oWrap As AVSAWrapping, ByVal wrapProps As WrapInfo_PB7, ByVal oWs As WindowSetInfo_PB7, ByVal oWin As WindowInfo_PB7, ByVal oGa As GrilleAppInfo_PB7, ByVal oUnitPm As PriceModContainer, ByVal iWindow As Integer, ByVal oSlabPm As PriceModContainer, ByVal oSlab As SlabInfo_PB7, ByVal iSlab As Integer)
    End Sub
    ''' <summary>
    ''' Mull-level shape: after the window set, window and grille caches come a mull container, the
    ''' MullInfo_PB7 and iMull, with no unit or slab container.
    ''' </summary>
    Private Sub GeneratePriceMods_PB7_R84831(ByVal oWrap As AVSAWrapping, ByVal wrapProps As WrapInfo_PB7, ByVal oWs As WindowSetInfo_PB7, ByVal oWin As WindowInfo_PB7, ByVal oGa As GrilleAppInfo_PB7, ByVal oMullPm As PriceModContainer, ByVal oMull As MullInfo_PB7, ByVal iMull As Integer)
    End Sub
    ''' <summary>
    ''' Book 8's rules repeat book 7's shapes in the same order (window, slab, none, window, slab,
    ''' mull) with _PB8 cache types.
    ''' </summary>
    Private Sub GeneratePriceMods_PB8_R86551(ByVal oWrap As AVSAWrapping, ByVal wrapProps As WrapInfo_PB8, ByVal oWs As WindowSetInfo_PB8, ByVal oWin As WindowInfo_PB8, ByVal oGa As GrilleAppInfo_PB8, ByVal oUnitPm As PriceModContainer, ByVal iWindow As Integer)
    End Sub
    ''' <summary>
    ''' oSlabPm is a separate parameter from oUnitPm, so a caller can hand in two different
    ''' PriceModContainer objects or the same one twice; the signature does not say which.
    ''' </summary>
    Private Sub GeneratePriceMods_PB8_R86552(ByVal oWrap As AVSAWrapping, ByVal wrapProps As WrapInfo_PB8, ByVal oWs As WindowSetInfo_PB8, ByVal oWin As WindowInfo_PB8, ByVal oGa As GrilleAppInfo_PB8, ByVal oUnitPm As PriceModContainer, ByVal iWindow As Integer, ByVal oSlabPm As PriceModContainer, ByVal oSlab As SlabInfo_PB8, ByVal iSlab As Integer)
    End Sub
    ''' <summary>
    ''' Like R84828, no container or index; every argument is a book 8 cache or the wrapping.
    ''' </summary>
    Private Sub GeneratePriceMods_PB8_R86553(ByVal oWrap As AVSAWrapping, ByVal wrapProps As WrapInfo_PB8, ByVal oWs As WindowSetInfo_PB8, ByVal oWin As WindowInfo_PB8, ByVal oGa As GrilleAppInfo_PB8)
    End Sub
    ''' <summary>
    ''' Window-level shape again, matching R86551.
    ''' </summary>
    Private Sub GeneratePriceMods_PB8_R86554(ByVal oWrap As AVSAWrapping, ByVal wrapProps As WrapInfo_PB8, ByVal oWs As WindowSetInfo_PB8, ByVal oWin As WindowInfo_PB8, ByVal oGa As GrilleAppInfo_PB8, ByVal oUnitPm As PriceModContainer, ByVal iWindow As Integer)
    End Sub
    ''' <summary>
    ''' Slab-level shape again, matching R86552; iSlab comes last, after oSlab.
    ''' </summary>
    Private Sub GeneratePriceMods_PB8_R86555(ByVal oWrap As AVSAWrapping, ByVal wrapProps As WrapInfo_PB8, ByVal oWs As WindowSetInfo_PB8, ByVal oWin As WindowInfo_PB8, ByVal oGa As GrilleAppInfo_PB8, ByVal oUnitPm As PriceModContainer, ByVal iWindow As Integer, ByVal oSlabPm As PriceModContainer, ByVal oSlab As SlabInfo_PB8, ByVal iSlab As Integer)
    End Sub
    ''' <summary>
    ''' Mull-level shape, taking oMull as a MullInfo_PB8, whose CF_ flags begin False and CFNotSet_
    ''' flags True; this body changes none of them.
    ''' </summary>
    Private Sub GeneratePriceMods_PB8_R86556(ByVal oWrap As AVSAWrapping, ByVal wrapProps As WrapInfo_PB8, ByVal oWs As WindowSetInfo_PB8, ByVal oWin As WindowInfo_PB8, ByVal oGa As GrilleAppInfo_PB8, ByVal oMullPm As PriceModContainer, ByVal oMull As MullInfo_PB8, ByVal iMull As Integer)
    End Sub
End Class
