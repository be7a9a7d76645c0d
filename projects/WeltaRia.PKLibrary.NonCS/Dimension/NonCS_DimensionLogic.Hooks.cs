namespace WeltaRia.PKLibrary
{
    /// <summary>
    /// The dimension logic's hooks and steps that a brand's WindowDimensionLogic (PK 215)
    /// overrides and no piece of the class holds: the configurator's windowset and window events,
    /// the shapes' fills and dimension changes, the bay and bow calculations, the size syncs, the
    /// sub-unit filters and the mull merging rules. By itself a step (but the fill's) changes nothing; a question
    /// hands back the plain answer its overrides start from.
    /// </summary>
    public partial class NonCS_DimensionLogic
    {
        /// <summary>
        /// Before a window set lays out its windows: its dimensions are filtered the standard way
        /// and each unit's frame size follows its call size, as the steps log it
        /// ("BeforeWindowSetFillWindows -> StandardWindowsetDimensionFiltering", "-> SyncCallSizeToFrameSize").
        /// </summary>
        public virtual void BeforeWindowSetFillWindows(AWindowset windowset)
        {
            StandardWindowsetDimensionFiltering(windowset);
            foreach (AWindow window in windowset.Windows)
                SyncCallSizeToFrameSize(window);
        }
        public virtual void AfterWindowSetFillWindows(AWindowset windowset) { }
        public virtual void BeforeWindowSetGrowSizeChanged(AWindowset windowset) { }
        public virtual void AfterWindowSetGrowSizeChanged(AWindowset windowset) { }
        public virtual void BeforeWindowSetDimensionChangeLogic(Dimension NewDimension, Dimension OldDimension, AWindowset windowset) { }
        public virtual void AfterWindowSetDimensionChangeLogic(Dimension NewDimension, Dimension OldDimension, AWindowset windowset) { }
        public virtual void BeforeWindowDimensionChangeLogic(Dimension NewDimension, Dimension OldDimension, AWindow window) { }
        public virtual void AfterRegenerateMulls(AfterRegenerateMullsParameters Params) { }
        public virtual void SetVisualIndicators(AWindowGroup oAWindowGroup) { }

        public virtual void StandardTipToTipDimensionLogic(AWindowset SourceWindowset, TipToTipTypes CurrentTipToTipMeasurement) { }
        public virtual void StandardWindowDimensionFiltering(AWindowset SourceWindowset, AWindow SourceWindow) { }
        public virtual void SashSplitDimensionLogic(AWindowset SourceWindowset, AWindow SourceWindow) { }
        public virtual void SyncWindowToWindowsetDimensions(AWindowset SourceWindowSet) { }
        public virtual void IncrementHeight_SyncStack(AWindowset Sourcewindowset, bool KeepWindowHeights, AWindow oWindow, ref float oCurrentStartY) { }

        public virtual void StandardGlassSubUnitDimenesionFiltering(AWindowset SourceWindowset, AWindow SourceWindow, AWindow SourceSubUnit) { }
        public virtual void StandardSlabSubUnitDimenesionFiltering(AWindowset SourceWindowset, AWindow SourceWindow, AWindow SourceSubUnit) { }
        protected virtual void StandardRailSubUnitDimenesionFiltering(AWindowset SourceWindowset, AWindow SourceWindow, AWindow SourceSubUnit) { }
        protected virtual void StandardStileSubUnitDimenesionFiltering(AWindowset SourceWindowset, AWindow SourceWindow, AWindow SourceSubUnit) { }
        protected virtual void StandardIntRailSubUnitDimenesionFiltering(AWindowset SourceWindowset, AWindow SourceWindow, AWindow SourceSubUnit) { }
        protected virtual void StandardIntStileSubUnitDimenesionFiltering(AWindowset SourceWindowset, AWindow SourceWindow, AWindow SourceSubUnit) { }
        public virtual void StandardGlassSubUnitDimensionLogic(AWindowset SourceWindowset, AWindow SourceWindow, AWindow SourceSubUnit, AWindow SourceParentSubUnit = null) { }
        public virtual void StandardSlabSubUnitDimensionLogic(AWindowset SourceWindowset, AWindow SourceWindow, AWindow SourceSubUnit, AWindow SourceParentSubUnit = null) { }

        public virtual void FillEyebrow(AWindowset windowset) { }
        public virtual void FillEllipseAboveSpringline(AWindowset windowset) { }
        public virtual void FillEyebrowAboveSpringline(AWindowset windowset) { }
        public virtual void FillQuarterEyebrowAboveSpringline(AWindowset windowset) { }
        public virtual void DimensionChangeLogicRectangle(Dimension NewDimension, Dimension OldDimension, AWindowset windowset) { }
        public virtual void DimensionChangeLogicEyebrow(Dimension NewDimension, Dimension OldDimension, AWindowset windowset) { }
        public virtual void DimensionChangeLogicEyebrowAboveSpringline(Dimension NewDimension, Dimension OldDimension, Windowset windowset) { }
        public virtual void DimensionChangeLogicQuarterEyebrowAboveSpringline(Dimension NewDimension, Dimension OldDimension, AWindowset windowset) { }
        public virtual void MullShapingIsoscelesTriangle(AWindowset Windowset) { }
        public virtual void MullShapingPentagon(AWindowset Windowset) { }

        /// <summary>The radius of a half round is half its overall frame width; another portion has none here.</summary>
        public virtual float GetRadiusfromWidth(AWindowset windowset, string ShapePortion)
        {
            Dimension width = windowset.Dimensions["Overall Frame Width"];
            return ShapePortion == "Half" && width != null ? width.Value / 2 : 0;
        }

        /// <summary>The bay's radii, calculated from the windowset's dimensions.</summary>
        public virtual BayCalculationProperties CalculateBayDimensions(AWindowset SourceWindowset, Dimension NewDimension, Dimension OldDimension)
        {
            return new BayCalculationProperties(SourceWindowset);
        }

        public virtual BayCalculationProperties CalculateBayDimensions(AWindowset SourceWindowset, AWindow SourceWindow, Dimension NewDimension, Dimension OldDimension)
        {
            return new BayCalculationProperties(SourceWindowset);
        }

        /// <summary>The bow's radii, calculated from the windowset's dimensions.</summary>
        public virtual BowCalculationProperties CalculateBowDimensions(AWindowset SourceWindowset, Dimension NewDimension, Dimension OldDimension)
        {
            return new BowCalculationProperties(SourceWindowset);
        }

        public virtual BowCalculationProperties CalculateBowDimensions(AWindowset SourceWindowset, AWindow SourceWindow, Dimension NewDimension, Dimension OldDimension)
        {
            return new BowCalculationProperties(SourceWindowset);
        }

        /// <summary>No tip to tip offsets: the tip to tip sizes are the frame sizes.</summary>
        public virtual OffsetSettings GetTipToTipOffsets(AWindowset SourceWindowset, TipToTipTypes CurrentTipToTipMeasurement)
        {
            return OffsetSettings.EmptyOffsetSettings;
        }

        public virtual float GetMiteredCornerOverallFrameOffset(AWindowset CornerUnit) { return 0; }

        protected virtual void SyncCallSizeToFrameSize(AWindow SourceWindow) { }
        protected virtual void SyncFrameSizeToCallSize(AWindow SourceWindow) { }
        protected virtual void SyncFrameSizesToCornerUnitSideSizes(AWindowset SourceWindowset) { }
        protected virtual void SyncCornerUnitSideSizesToFrameSizes(AWindowset SourceWindowset) { }
        public virtual void SyncCornerSizesToTipToTipSizes(AWindowset SourceWindowset, OffsetSettings SourceOffsets) { }
        public virtual void SyncTipToTipSizesToCornerSizes(AWindowset SourceWindowset, OffsetSettings SourceOffsets) { }
        protected virtual CallWidthToCallHeightList GetWindowCallSizeAnswers(AWindowset SourceWindowset, AWindow SourceWindow)
        {
            return new CallWidthToCallHeightList();
        }

        /// <summary>Mulls that line up merge unless a brand's rule keeps them apart.</summary>
        protected virtual bool ShouldMergeVMulls(Mull LowerMull, Mull UpperMull, AfterRegenerateMullsParameters Params) { return true; }
        protected virtual bool ShouldMergeHMulls(Mull LeftMull, Mull RightMull, AfterRegenerateMullsParameters Params) { return true; }
        protected virtual bool AreVMullsNeighbors(Mull LowerMull, Mull UpperMull, AWindowGroup WG) { return false; }
    }
}
