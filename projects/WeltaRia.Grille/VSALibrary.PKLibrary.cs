namespace WeltaRia
{
    public partial class VSALibrary
    {
        /// <summary>
        /// The client objects a PK library names when it runs another library's class by ID: the
        /// bill of materials' estimate runs the routings and assembly instructions of PK library 1029.
        /// </summary>
        public enum vsaClientObject
        {
            EstimateBOM = 1029
        }
    }
}
