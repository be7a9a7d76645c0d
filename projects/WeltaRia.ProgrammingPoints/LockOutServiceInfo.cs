/*
 * Parameters for a service lock-out hook; unlike EditServiceOrderInfo, the line item master is not
 * passed to the constructor but assigned afterwards through a property.
 */
using ZALDETIA.ApplicationObject;
using TormeVex.Quotation;

namespace WeltaRia.ProgrammingPoints
{
    public class LockOutServiceInfo :BaseQuoteProgrammingPointParams
    {
        #region Constructor

        public LockOutServiceInfo(clsApplicationObject appObject, clsQuotation quote) : base(appObject, quote)
        { 
        }

        #endregion

        #region Private Variables

        /// <summary>
        /// Null until LineItemMaster is assigned, since the constructor leaves it unset.
        /// </summary>
        private clsLineItemMaster m_oMaster;

        #endregion

        #region Public Properties

        /// <summary>
        /// Common Library line item master object
        /// [Read/Write]
        /// </summary>
        public clsLineItemMaster LineItemMaster
        {
            get { return m_oMaster; }
            set { m_oMaster = value; }
        }

        #endregion

    }
}
