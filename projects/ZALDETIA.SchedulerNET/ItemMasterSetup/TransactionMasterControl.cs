// Written from its caller (MasterControlInventory, its "Setup-Journal" tab).
using ZALDETIA.BaseControls;

namespace ZALDETIA.TransactionControl
{
    /// <summary>The journal tab: a strip of journals (TransactionControl), one per item and location, on ZALDETIA.BaseControls's BaseControl.</summary>
    public class TransactionMasterControl : BaseControl
    {
    }
}
