namespace WeltaRia
{
    public partial class WindowGroup
    {
        public WindowGroup()
        {
        }

        /// <summary>A group over that data access and PK library (null: none yet), as Windowset's constructor takes its data access.</summary>
        public WindowGroup(WeltaRia.Data.IDataAccess DataAccess, AVSALibrary LibraryObject)
        {
            this.DataAccess = DataAccess;
            this.LibraryObject = LibraryObject;
        }
    }
}
