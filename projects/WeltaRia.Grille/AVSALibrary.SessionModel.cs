using WeltaRia.BusinessLogic;

namespace WeltaRia
{
    /// <summary>
    /// The hooks a PK library overrides when the session builds more lines or copies a unit into
    /// mulling sites: the model lets no question differ between built lines and sets nothing
    /// more up for a copy.
    /// </summary>
    public abstract partial class AVSALibrary
    {
        public virtual void GetBuildMoreInfo(BuildMoreParameters parameters)
        {
        }

        public virtual void MullCopyWindowsetSetup(MullCopyWindowsetParameters parameters)
        {
        }
    }
}
