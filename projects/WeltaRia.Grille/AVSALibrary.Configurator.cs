using System.Collections.Generic;
using TormeVex;
using TormeVex.Brands;

namespace WeltaRia
{
    /// <summary>
    /// The PK library's hooks the configurator calls around a series change, a transformation and
    /// PK testing: a brand's library overrides them; the generic one leaves what it is handed as it is.
    /// </summary>
    public abstract partial class AVSALibrary
    {
        public virtual void BeforeTransformation(TransformationParameters parameters)
        {
        }

        public virtual void AfterTransformation(TransformationParameters parameters)
        {
        }

        /// <summary>May replace the target window set of a series change (parameters.TargetWSID).</summary>
        public virtual void OverrideSeriesChangeMapping(OverrideSeriesChangeMappingParameters parameters)
        {
        }

        public virtual void BeforeSyncMullData(SeriesChangeSyncMullDataParameters parameters)
        {
        }

        public virtual void AfterSyncMullData(SeriesChangeSyncMullDataParameters parameters)
        {
        }

        /// <summary>Gives the target window (the window set when none is named) the frame size the PK test applies.</summary>
        public virtual void ApplyFrameSizeForPKTesting(ApplyFrameSizeForPKTestingParams parameters)
        {
            if (parameters.TargetWindow != null)
            {
                parameters.TargetWindow.Width = parameters.FrameWidthToApply;
                parameters.TargetWindow.Height = parameters.FrameHeightToApply;
            }
            else if (parameters.TargetWindowset != null)
            {
                parameters.TargetWindowset.Width = parameters.FrameWidthToApply;
                parameters.TargetWindowset.Height = parameters.FrameHeightToApply;
            }
        }

        public virtual void GetNomenclatureSearchSettings(GetNomenclatureSearchSettingsParams parameters)
        {
        }

        /// <summary>Fills the dimension answers PK testing needs first; the generic library needs none.</summary>
        public virtual void GetRequiredCustomDimensionAnswersForPKTesting(CustomDimensionRequiredAnswersParameters parameters)
        {
        }

        /// <summary>Fills the custom dimensions the PK test harness offers; the generic library offers none.</summary>
        public virtual void GetPKTestingCustomDimensions(CustomDimensionsParameters parameters)
        {
        }

        /// <summary>May map each window set to another brand's, or veto the transformation (DoTransformation false); the generic library leaves the mapping as it is handed.</summary>
        public virtual void CalculateTransformationMapping(CalculateTransformationMappingArguments arguments)
        {
        }

        /// <summary>Runs the library's public function of that name with the parameters, and gives its result.</summary>
        public virtual object RunCustomPKFunction(RunCustomPKFunctionParams parameters)
        {
            return RunFunction(parameters.FunctionName, parameters.Parameters);
        }

        /// <summary>The unit types a stained glass unit of the group may take; the generic library offers none.</summary>
        public virtual List<SGUnitTypeOption> GetStainedGlassUnitTypes(AWindowGroup windowGroup)
        {
            return new List<SGUnitTypeOption>();
        }

        /// <summary>The brands the configurator offers, as the library may change them.</summary>
        public virtual BrandList ModifyBrandList(BrandList brands)
        {
            return brands;
        }
    }
}
