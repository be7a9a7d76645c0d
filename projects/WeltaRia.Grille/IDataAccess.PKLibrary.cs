namespace WeltaRia.Data
{
    public partial interface IDataAccess
    {
        /// <summary>Class ClassName of PK library ID, as the data access's class factory loads it (PK&lt;ID&gt;.dll).</summary>
        object GetPKLibrary(int ID, string ClassName);
    }
}
