// Measure stand-in (h580): the two calls of h579's BaseDataAccess.ItemMaster.cs that 226's inventory screen names,
// with h579's signatures. The coordinator drops this folder at the merge.
namespace ZALDETIA.SchedulerNET
{
    public partial class BaseDataAccess
    {
        public virtual bool UserCanAccessPKTools { get { return false; } }

        public virtual double GetItemMasterBomPartMappingCost(string Code, string BomXml) { return 0; }
    }
}
