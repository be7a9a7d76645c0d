using System.Collections;

namespace WeltaRia.Data
{
    /// <summary>
    /// The PK database a model object or editor reads from; WeltaRia.Data's IAppDataAccess extends it
    /// and its LocalDataAccess and RemoteDataAccess implement it.
    /// </summary>
    public interface IDataAccess
    {
        bool DebugMode { get; }

        /// <summary>The stained-glass pieces (SGPiece), by GlassID.</summary>
        ArrayList GetStainedGlassList();

        /// <summary>The stored value of the dimension named by type; for "TotalThickness" its text is returned in type.</summary>
        double GetSGDimension(ref string type);
    }
}
