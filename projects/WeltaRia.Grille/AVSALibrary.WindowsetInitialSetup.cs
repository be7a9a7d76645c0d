namespace WeltaRia
{
    public abstract partial class AVSALibrary
    {
        /// <summary>
        /// Runs a hook of the brand's window set set-up, PK library 205's WindowsetInitialSetup, as
        /// the window group runs its additional line items there; a library with no data access, or a
        /// brand whose class factory finds no such PK library (it throws), runs none.
        /// </summary>
        public virtual object RunWindowsetInitialSetup(string hook, params object[] parameters)
        {
            return RunPKLibraryHook(205, "WindowsetInitialSetup", hook, parameters);
        }

        /// <summary>Runs a hook of a class of the brand's PK library; none when that library can't be had (see RunWindowsetInitialSetup).</summary>
        public virtual object RunPKLibraryHook(int LibraryID, string ClassName, string hook, params object[] parameters)
        {
            try
            {
                if (DataAccess == null || DataAccess.GetPKLibrary(LibraryID, ClassName) == null)
                    return null;
            }
            catch (System.Exception)
            {
                return null;
            }
            return RunPKLibraryClassFunction(LibraryID, ClassName, hook, parameters);
        }
    }
}
