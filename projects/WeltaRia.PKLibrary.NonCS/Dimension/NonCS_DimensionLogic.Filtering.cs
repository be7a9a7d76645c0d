using System.Collections.Generic;

namespace WeltaRia.PKLibrary
{
    /// <summary>
    /// The steps of the standard windowset dimension filtering (NonCS_DimensionLogic) that no piece of the class
    /// holds: the availability rule, the assignment check, the tip to tip measurement types, the
    /// call sizes, the corner unit sides and the workflow hooks a brand's library overrides.
    /// </summary>
    public partial class NonCS_DimensionLogic
    {
        /// <summary>The answers of "TipToTip Measurement Type" with the tip to tip type each names.</summary>
        private static readonly Dictionary<TipToTipTypes, string> TipToTipAnswerNames = new Dictionary<TipToTipTypes, string>
        {
            { TipToTipTypes.RoughOpening, "Rough Opening" },
            { TipToTipTypes.BrickMould, "Brickmould" },
            { TipToTipTypes.Glass, "Glass" },
            { TipToTipTypes.Custom1, "Custom1" },
            { TipToTipTypes.Custom2, "Custom2" }
        };

        /// <summary>
        /// The standard availability of a windowset dimension: shown when Available; locked when
        /// the windowset is grow size (its overall sizes follow its windows) or when the caller
        /// locks it (a size taken from the tip to tip or call sizes). A missing dimension is skipped.
        /// </summary>
        public virtual void SetWindowsetDimensionAvailabilityStandard(bool GrowSize, bool Locked, Dimension SourceDimension, bool Available)
        {
            if (SourceDimension == null)
                return;
            SourceDimension.Visible = Available;
            SourceDimension.Locked = GrowSize || Locked;
        }

        /// <summary>
        /// The standard availability of a window dimension: shown when Available; entered only in a
        /// grow size windowset (else the windowset's overall size and splits give it). A missing
        /// dimension is skipped.
        /// </summary>
        public virtual void SetWindowDimensionAvailabilityStandard(bool GrowSize, Dimension SourceDimension, bool Available)
        {
            if (SourceDimension == null)
                return;
            SourceDimension.Visible = Available;
            SourceDimension.Locked = !GrowSize;
        }

        /// <summary>
        /// Whether the windowset holds the dimensions its filtering reads for its shape: the tip to
        /// tip measurement type, and with a pitch entry its rise and run and the size the pitch gives.
        /// </summary>
        public virtual bool IsAssignedDimensionsValid(AWindowset SourceWindowset)
        {
            DimensionList dimensions = SourceWindowset.Dimensions;
            if (!dimensions.DimensionExists("TipToTip Measurement Type"))
                return false;
            if (!dimensions.DimensionExists("Roof Pitch Entry"))
                return true;
            if (!dimensions.DimensionExists("Roof Pitch Rise") || !dimensions.DimensionExists("Roof Pitch Run"))
                return false;
            switch (SourceWindowset.Shape)
            {
                case WindowTypes.Eyebrow_Triangle:
                    return dimensions.DimensionExists("Overall Frame Height");
                case WindowTypes.Trapezoid_King:
                case WindowTypes.Trapezoid_Queen:
                    return dimensions.DimensionExists("Overall Frame Pitch Offset");
                case WindowTypes.Half_Octagon:
                    return dimensions.DimensionExists("Overall Frame Head Length");
            }
            return true;
        }

        /// <summary>Whether the windowset is sized by a tip to tip measurement rather than its frame.</summary>
        public virtual bool IsWindowsetMeasuringByTipToTip(AWindowset SourceWindowset)
        {
            return TipToTipAnswerNames.ContainsKey(SharedLibrary.GetTipToTipType(SourceWindowset.Dimensions));
        }

        /// <summary>
        /// The measurement types the windowset offers, by answer name: the frame size always, the
        /// glass and custom tip to tips where the windowset turns them on.
        /// </summary>
        public virtual Dictionary<string, bool> GetAvailableTipToTipMeasurementTypes(AWindowset SourceWindowset)
        {
            return new Dictionary<string, bool>
            {
                { "Frame Size", true },
                { "Glass", SourceWindowset.TipToTipGlassVisible },
                { "Custom1", SourceWindowset.TipToTipCustom1Visible },
                { "Custom2", SourceWindowset.TipToTipCustom2Visible }
            };
        }

        /// <summary>
        /// Shows the answers of "TipToTip Measurement Type" that are available (and its blank one),
        /// hides the others, and keeps the current answer only while it is shown.
        /// </summary>
        public virtual void FilterMeasurementTypeQuestionAnswers(DimensionList Dimensions, Dictionary<string, bool> AvailableTypes)
        {
            Dimension measurementType = Dimensions["TipToTip Measurement Type"];
            if (measurementType == null)
                return;
            foreach (Answer answer in measurementType.Answers)
            {
                bool available;
                answer.Visible = answer.IsBlankAnswer() || (AvailableTypes.TryGetValue(answer.BackendName, out available) && available);
            }
            SharedLibrary.QnAHelpers.ValidateCurrentAnswerShared(measurementType, SharedLibrary.IsNomenclatureBrand(this));
        }

        /// <summary>The tip to tip types of the shown answers of "TipToTip Measurement Type", whose sizes may be displayed.</summary>
        public virtual List<TipToTipTypes> GetTipToTipTypesForDisplayOnly(DimensionList Dimensions)
        {
            List<TipToTipTypes> types = new List<TipToTipTypes>();
            Dimension measurementType = Dimensions["TipToTip Measurement Type"];
            if (measurementType == null)
                return types;
            foreach (Answer answer in measurementType.Answers)
            {
                TipToTipTypes type = SharedLibrary.GetTipToTipType(answer.BackendName);
                if (answer.Visible && type != TipToTipTypes.Undefined && !types.Contains(type))
                    types.Add(type);
            }
            return types;
        }

        /// <summary>
        /// The word a tip to tip type's dimensions are named by: its measurement type answer (for
        /// display) or its type name; empty for the frame and no tip to tip.
        /// </summary>
        public virtual string GetTipToTipIdentifierString(TipToTipTypes TipToTipType, bool ForDisplay, DimensionWorkflowSettingsTS WFSettings)
        {
            string answerName;
            if (!TipToTipAnswerNames.TryGetValue(TipToTipType, out answerName))
                return string.Empty;
            return ForDisplay ? answerName : TipToTipType.ToString();
        }

        /// <summary>Whether the tip to tip offsets of the shape's sides follow its true geometry: the library's setting.</summary>
        public virtual bool TipToTipUseTrueGeometricOffsets(WindowTypes Shape)
        {
            return CommonConstants.TipToTipTrueGeometricOffsets;
        }

        /// <summary>
        /// The call sizes of the windowset: a call width or height keeps its current answer only
        /// while that answer is shown.
        /// </summary>
        public virtual void CallSizeFilteringWindowset(AWindowset SourceWindowset)
        {
            bool nomenclature = SharedLibrary.IsNomenclatureBrand(this);
            SharedLibrary.QnAHelpers.ValidateCurrentAnswerShared(SourceWindowset.Dimensions["Overall Call Width"], nomenclature);
            SharedLibrary.QnAHelpers.ValidateCurrentAnswerShared(SourceWindowset.Dimensions["Overall Call Height"], nomenclature);
        }

        /// <summary>A corner unit measured tip to tip enters the tip to tip width of each side.</summary>
        public virtual void FilterCornerUnitTipToTipDimensions(AWindowset SourceWindowset)
        {
            bool isCorner = SourceWindowset.ProductConfiguration == ProductConfigurations.Corner;
            SetWindowsetDimensionAvailabilityStandard(SourceWindowset.GrowSize, false, SourceWindowset.Dimensions["TipToTip Side 1 Width"], isCorner);
            SetWindowsetDimensionAvailabilityStandard(SourceWindowset.GrowSize, false, SourceWindowset.Dimensions["TipToTip Side 2 Width"], isCorner);
        }

        /// <summary>
        /// A corner unit shows the frame width of each side, locked when the windowset is measured
        /// tip to tip; other windowsets hide them.
        /// </summary>
        public virtual void FilterCornerUnitWindowsetDimensions(AWindowset SourceWindowset)
        {
            bool isCorner = SourceWindowset.ProductConfiguration == ProductConfigurations.Corner;
            bool usingTipToTip = IsWindowsetMeasuringByTipToTip(SourceWindowset);
            SetWindowsetDimensionAvailabilityStandard(SourceWindowset.GrowSize, usingTipToTip, SourceWindowset.Dimensions["Side 1 Width"], isCorner);
            SetWindowsetDimensionAvailabilityStandard(SourceWindowset.GrowSize, usingTipToTip, SourceWindowset.Dimensions["Side 2 Width"], isCorner);
        }

        /// <summary>
        /// The measuring workflows (in home, in store) enter the desired size: the desired tip to tip
        /// width and height when the windowset is measured tip to tip, else the desired width and height.
        /// </summary>
        public virtual void DimensionWF_StandardWindowsetDimensionFiltering(AWindowset SourceWindowset)
        {
            bool usingTipToTip = IsWindowsetMeasuringByTipToTip(SourceWindowset);
            DimensionList dimensions = SourceWindowset.Dimensions;
            SetWindowsetDimensionAvailabilityStandard(SourceWindowset.GrowSize, false, dimensions["Desired Width"], !usingTipToTip);
            SetWindowsetDimensionAvailabilityStandard(SourceWindowset.GrowSize, false, dimensions["Desired Height"], !usingTipToTip);
            SetWindowsetDimensionAvailabilityStandard(SourceWindowset.GrowSize, false, dimensions["Desired TipToTip Width"], usingTipToTip);
            SetWindowsetDimensionAvailabilityStandard(SourceWindowset.GrowSize, false, dimensions["Desired TipToTip Height"], usingTipToTip);
        }

        /// <summary>The dealer workflow's own windowset dimension rules: a brand's library overrides it.</summary>
        public virtual void VendorWF_StandardWindowsetDimensionFiltering(AWindowset SourceWindowset, DimensionWorkflowSettingsTS WFSettings)
        {
        }

        /// <summary>The in-home workflow's own windowset dimension rules: a brand's library overrides it.</summary>
        public virtual void InHomeWF_StandardWindowsetDimensionFiltering(AWindowset SourceWindowset)
        {
        }

        /// <summary>The in-store workflow's own windowset dimension rules: a brand's library overrides it.</summary>
        public virtual void InStoreWF_StandardWindowsetDimensionFiltering(AWindowset SourceWindowset, DimensionWorkflowSettingsTS WFSettings)
        {
        }

        /// <summary>
        /// A Kub unit's own windowset dimension rules, run after the generic shape rules. No project
        /// says what they are: the generic rules stand.
        /// </summary>
        public static class SkywallUnit
        {
            public static void FilterWindowsetDimensions(AWindowset SourceWindowset)
            {
            }
        }

        /// <summary>The library's last word on a windowset's dimensions: a brand's library overrides it.</summary>
        public virtual void WindowsetDimensionFiltering(ref AWindowset SourceWindowset)
        {
        }
    }
}
