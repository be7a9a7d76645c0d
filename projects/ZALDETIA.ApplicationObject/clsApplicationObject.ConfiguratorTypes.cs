namespace ZALDETIA.ApplicationObject
{
    public partial class clsApplicationObject
    {
        /// <summary>An empty object that the configurator loads a serialization into. The flag is not read: nothing in the tree shows what it changes.</summary>
        public clsApplicationObject(bool bForSerialization) : this()
        {
        }
    }
}
