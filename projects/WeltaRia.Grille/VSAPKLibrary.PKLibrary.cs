namespace WeltaRia
{
    public partial class VSAPKLibrary
    {
        /// <summary>
        /// A PK's custom mull value calculator, which CSSharedFunctions.CustomMullValue runs by name;
        /// a PK without one leaves FunctionFound unset and the value 0.
        /// </summary>
        public virtual float CustomMullValue(string FunctionName, VSACommon oCommon, Mull oMull, ref bool FunctionFound)
        {
            return 0;
        }

        /// <summary>Whether the window set's initial setup builds these templates as an entry door system door; a PK without entry doors does not.</summary>
        public virtual bool UseEdsAdpAsDoor(WindowTemplates templates)
        {
            return false;
        }

        /// <summary>Whether the window set's initial setup builds these templates as an entry door system transom; a PK without entry doors does not.</summary>
        public virtual bool UseEdsAdpAsTransom(WindowTemplates templates)
        {
            return false;
        }
    }
}
