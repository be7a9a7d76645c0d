using WeltaRia.BusinessLogic;

namespace WeltaRia
{
    /// <summary>
    /// The hooks a PK library overrides when the session builds more lines, copies a unit into
    /// mulling sites, takes a touch quote's takeoff after product selection or presets a
    /// nomenclature's dimensions, or syncs one window set's answers (the sync runs the brand's window set set-up, PK 205)
    /// into another: the model lets no question differ between built lines and
    /// changes nothing more.
    /// </summary>
    public abstract partial class AVSALibrary
    {
        public virtual void GetBuildMoreInfo(BuildMoreParameters parameters)
        {
        }

        public virtual void MullCopyWindowsetSetup(MullCopyWindowsetParameters parameters)
        {
        }

        public virtual void FromTakeoffAfterProductSelection(FromTakeoffAfterProductSelectionParameters parameters)
        {
        }

        public virtual void ApplyNomenclatureDimensions(ApplyNomenclatureDimensionsParameters parameters)
        {
        }

        public virtual void BeforeSyncWindowSetData(SyncWindowSetDataParameters Params)
        {
            RunWindowsetInitialSetup("BeforeSyncWindowSetData", Params);
        }

        public virtual void AfterSyncWindowSetData(SyncWindowSetDataParameters Params)
        {
            RunWindowsetInitialSetup("AfterSyncWindowSetData", Params);
        }
    }
}
