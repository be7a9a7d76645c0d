using ZALDETIA.CustomUIFramework;

namespace WeltaRia.ProgrammingPoints
{
    public abstract partial class AProgrammingPoints
    {
        /// <summary>The customer's custom UI (its modules by region); by default there is none.</summary>
        public virtual ABootstrapper GetCustomUIFrameworkInstance() { return null; }
    }
}
