namespace WeltaRia
{
    /// <summary>
    /// The PK library that the program loads and hands to each script class it creates: runs a
    /// library function by name, or a function of a numbered PK library class.
    /// </summary>
    public abstract class AVSALibrary
    {
        public abstract object RunFunction(string FunctionName, params object[] Parameters);

        public abstract object RunPKLibraryClassFunction(int LibraryID, string ClassName, string FunctionName, params object[] Parameters);
    }
}
