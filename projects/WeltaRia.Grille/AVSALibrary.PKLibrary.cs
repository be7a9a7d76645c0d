namespace WeltaRia
{
    public abstract partial class AVSALibrary
    {
        /// <summary>Runs a function of a class of PK library LibraryID given as a long (as a pricing class passes CLng(ID)).</summary>
        public object RunPKLibraryClassFunction(long LibraryID, string ClassName, string FunctionName, params object[] Parameters)
        {
            return RunPKLibraryClassFunction((int)LibraryID, ClassName, FunctionName, Parameters);
        }
    }
}
