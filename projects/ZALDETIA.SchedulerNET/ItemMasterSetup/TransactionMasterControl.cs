// Written from its caller (226's MasterControlInventory, its "Setup-Journal" tab); in no part.
using ZALDETIA.BaseControls;

namespace ZALDETIA.TransactionControl
{
    /// <summary>The journal tab: a strip of journals (151's TransactionControl), one per item and location, on 063's BaseControl.</summary>
    public class TransactionMasterControl : BaseControl
    {
    }
}
