// Stand-in for the quoting program's data access, which the program hands to each window group
// it creates (not rebuilt).
namespace WeltaRia
{
    public abstract class AVSADataAccess
    {
        /// <summary>A new instance of the wrapping class of this mull window group ID.</summary>
        public abstract AVSAWrapping GetMullWindowGroupClass(int ID);
    }
}
