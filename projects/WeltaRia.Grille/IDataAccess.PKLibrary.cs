namespace WeltaRia.Data
{
    public partial interface IDataAccess
    {
        /// <summary>Class ClassName of PK library ID, as the data access's class factory loads it (PK&lt;ID&gt;.dll).</summary>
        object GetPKLibrary(int ID, string ClassName);

        /// <summary>The call sizes of the units of that short description.</summary>
        WeltaRia.CallWidthToCallHeightList GetWindowCallSizeAnswers(string ShortDescription);

        /// <summary>A new instance of the parametric of that class.</summary>
        object GetParametric(string Class);

        /// <summary>The vertical mulls of a window set that many wide and high.</summary>
        object GetWindowSetVMulls(int WSID, int NumberWide, int NumberHigh);

        /// <summary>A new common, set up with the data access's settings and objects.</summary>
        object GetCommonObject();

        /// <summary>Every window set (WindowSetInfo).</summary>
        System.Collections.ArrayList GetAllWindowsets();

        /// <summary>The program's folder, which output folders are named under.</summary>
        string AppPath { get; }

        /// <summary>The window sets the source window sets transform to.</summary>
        System.Collections.Generic.List<WeltaRia.Data.TransformationMapping> GetTransformationMappings(System.Collections.Generic.List<int> SourceWSIDs);
    }
}
