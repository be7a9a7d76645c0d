using System.Collections;

namespace WeltaRia.Data
{
    /// <summary>
    /// The PK database a model object or editor reads from; WeltaRia.Data's IAppDataAccess extends it
    /// and its LocalDataAccess and RemoteDataAccess implement it.
    /// </summary>
    public interface IDataAccess
    {
        bool DebugMode { get; set; }

        /// <summary>The stained-glass pieces (SGPiece), by GlassID.</summary>
        ArrayList GetStainedGlassList();

        /// <summary>The stored value of the dimension named by type; for "TotalThickness" its text is returned in type.</summary>
        double GetSGDimension(ref string type);

        object GetGrilleAppClass(int GAI, string monikeranddll);
        
        object GetGrillePatternClass(int GPI, string monikeranddll);
        
        int CurrentBrandID { get; }
        
        bool CreatingPKCache { get; set; }
        
        /// <summary>The brand's product groups, by key.</summary>
        System.Collections.Hashtable ProductGroups { get; }

        /// <summary>The connection string of the PK database, which the PK library's own queries open.</summary>
        string ConnectionString { get; }

        /// <summary>The wrapping class of the wrap ID, which a window group mulls with.</summary>
        object GetMullWindowGroupClass(int WrapID);
    }
}
